namespace VALRETIA.SETool.DraftBackground.View
{
    internal partial class SEUpdaterForm1
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ToolStripStatusLabel ProgressStatus;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private ToolStripX toolStrip1;
        private System.Windows.Forms.ToolStripLabel LabelCompareMode;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SEUpdaterForm1));
            this.ProgressStatus = new System.Windows.Forms.ToolStripStatusLabel();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.OLVSheetList = new BrightIdeasSoftware.ObjectListView();
            this.ListViewImages = new System.Windows.Forms.ImageList(this.components);
            this.toolStrip1 = new VALRETIA.SETool.DraftBackground.View.ToolStripX();
            this.LabelCompareMode = new System.Windows.Forms.ToolStripLabel();
            this.CompareMode = new System.Windows.Forms.ToolStripComboBox();
            this.AddNewSheets = new System.Windows.Forms.ToolStripSplitButton();
            this.NewSheetsAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.NewSheetsNoAdd = new System.Windows.Forms.ToolStripMenuItem();
            this.ButtonInfo = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.ButtonOK = new System.Windows.Forms.ToolStripButton();
            this.statusStrip1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.OLVSheetList)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ProgressStatus
            // 
            this.ProgressStatus.Name = "ProgressStatus";
            this.ProgressStatus.Size = new System.Drawing.Size(41, 17);
            this.ProgressStatus.Text = "Label1";
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ProgressStatus});
            this.statusStrip1.Location = new System.Drawing.Point(0, 379);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(531, 22);
            this.statusStrip1.TabIndex = 5;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // OLVSheetList
            // 
            this.OLVSheetList.CellEditUseWholeCell = false;
            this.OLVSheetList.Cursor = System.Windows.Forms.Cursors.Default;
            this.OLVSheetList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.OLVSheetList.HideSelection = false;
            this.OLVSheetList.HighlightBackgroundColor = System.Drawing.Color.Empty;
            this.OLVSheetList.HighlightForegroundColor = System.Drawing.Color.Empty;
            this.OLVSheetList.Location = new System.Drawing.Point(0, 38);
            this.OLVSheetList.Name = "OLVSheetList";
            this.OLVSheetList.Size = new System.Drawing.Size(531, 341);
            this.OLVSheetList.TabIndex = 10;
            this.OLVSheetList.UseCompatibleStateImageBehavior = false;
            this.OLVSheetList.View = System.Windows.Forms.View.Details;
            // 
            // ListViewImages
            // 
            this.ListViewImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ListViewImages.ImageStream")));
            this.ListViewImages.TransparentColor = System.Drawing.Color.Transparent;
            this.ListViewImages.Images.SetKeyName(0, "CheckGreen");
            this.ListViewImages.Images.SetKeyName(1, "CheckBlue");
            this.ListViewImages.Images.SetKeyName(2, "Flash");
            this.ListViewImages.Images.SetKeyName(3, "Add");
            this.ListViewImages.Images.SetKeyName(4, "Problem");
            this.ListViewImages.Images.SetKeyName(5, "Sheet");
            this.ListViewImages.Images.SetKeyName(6, "Edit");
            // 
            // toolStrip1
            // 
            this.toolStrip1.CanOverflow = false;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.LabelCompareMode,
            this.CompareMode,
            this.AddNewSheets,
            this.ButtonInfo,
            this.toolStripSeparator1,
            this.ButtonOK});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(531, 38);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 9;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // LabelCompareMode
            // 
            this.LabelCompareMode.Name = "LabelCompareMode";
            this.LabelCompareMode.Size = new System.Drawing.Size(71, 35);
            this.LabelCompareMode.Text = "CompMode";
            // 
            // CompareMode
            // 
            this.CompareMode.Name = "CompareMode";
            this.CompareMode.Size = new System.Drawing.Size(100, 38);
            this.CompareMode.SelectedIndexChanged += new System.EventHandler(this.CompareMode_SelectedIndexChanged);
            // 
            // AddNewSheets
            // 
            this.AddNewSheets.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.NewSheetsAdd,
            this.NewSheetsNoAdd});
            this.AddNewSheets.Image = global::VALRETIA.SETool.DraftBackground.Properties.Resources.Plus_Green_32x32;
            this.AddNewSheets.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.AddNewSheets.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.AddNewSheets.Name = "AddNewSheets";
            this.AddNewSheets.Size = new System.Drawing.Size(105, 35);
            this.AddNewSheets.Text = "NewSheets";
            // 
            // NewSheetsAdd
            // 
            this.NewSheetsAdd.Image = global::VALRETIA.SETool.DraftBackground.Properties.Resources.Plus_Green_32x32;
            this.NewSheetsAdd.Name = "NewSheetsAdd";
            this.NewSheetsAdd.Size = new System.Drawing.Size(119, 22);
            this.NewSheetsAdd.Text = "Do Add";
            this.NewSheetsAdd.Click += new System.EventHandler(this.NewSheetsAdd_Click);
            // 
            // NewSheetsNoAdd
            // 
            this.NewSheetsNoAdd.Image = global::VALRETIA.SETool.DraftBackground.Properties.Resources.Plus_Grey_32_32;
            this.NewSheetsNoAdd.Name = "NewSheetsNoAdd";
            this.NewSheetsNoAdd.Size = new System.Drawing.Size(119, 22);
            this.NewSheetsNoAdd.Text = "Not Add";
            this.NewSheetsNoAdd.Click += new System.EventHandler(this.NewSheetsNoAdd_Click);
            // 
            // ButtonInfo
            // 
            this.ButtonInfo.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ButtonInfo.Image = ((System.Drawing.Image)(resources.GetObject("ButtonInfo.Image")));
            this.ButtonInfo.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ButtonInfo.Name = "ButtonInfo";
            this.ButtonInfo.Size = new System.Drawing.Size(28, 35);
            this.ButtonInfo.Text = "Info";
            this.ButtonInfo.Click += new System.EventHandler(this.ButtonInfo_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 38);
            // 
            // ButtonOK
            // 
            this.ButtonOK.BackColor = System.Drawing.SystemColors.ControlLight;
            this.ButtonOK.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.ButtonOK.Image = ((System.Drawing.Image)(resources.GetObject("ButtonOK.Image")));
            this.ButtonOK.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.ButtonOK.Margin = new System.Windows.Forms.Padding(5);
            this.ButtonOK.Name = "ButtonOK";
            this.ButtonOK.Size = new System.Drawing.Size(54, 28);
            this.ButtonOK.Text = "OK";
            this.ButtonOK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.ButtonOK.Click += new System.EventHandler(this.ButtonOK_Click);
            // 
            // SEUpdaterForm1
            // 
            this.ClientSize = new System.Drawing.Size(531, 401);
            this.Controls.Add(this.OLVSheetList);
            this.Controls.Add(this.toolStrip1);
            this.Controls.Add(this.statusStrip1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SEUpdaterForm1";
            this.ShowInTaskbar = false;
            this.Text = "SEUpdater";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form1_FormClosing);
            this.Load += new System.EventHandler(this.Form1_Load);
            this.VisibleChanged += new System.EventHandler(this.Form1_VisibleChanged);
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.OLVSheetList)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ToolStripComboBox CompareMode;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton ButtonOK;
        private BrightIdeasSoftware.ObjectListView OLVSheetList;
        private System.Windows.Forms.ToolStripButton ButtonInfo;
        internal System.Windows.Forms.ImageList ListViewImages;
        private System.Windows.Forms.ToolStripSplitButton AddNewSheets;
        private System.Windows.Forms.ToolStripMenuItem NewSheetsAdd;
        private System.Windows.Forms.ToolStripMenuItem NewSheetsNoAdd;
    }
}
