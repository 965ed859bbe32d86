/*
 * Drives the draft-update command: InitDialog restores the first dialog's position and size from
 * the private options and builds a DocumentUpdater for the active document, while SaveDialog
 * writes the position and size back. InitStep ends the command when no updater exists, otherwise
 * shows the dialog and switches on. SwitchFunction then either hides the form and terminates (step
 * 0) or shows the form with a translated prompt (step 1). _DocumentUpdater is the state shared
 * between these steps, and only InitDialog assigns it, so InitStep's decision depends on what
 * InitDialog produced.
 */
namespace VALRETIA.SETool.DraftBackground
{
    using System;
    using System.Windows.Forms;
    using VALRETIA.Framework.Text;
    using VALRETIA.ToolsBase;
    using SolidEdgeFramework_VALRETIA;

    /// <summary>
    /// The command behavior of the program
    /// </summary>
    class ToolBehavior_Updater : StandardCommandBehavior
    {
        #region class needed members
        /// <summary>
        /// the logger of the base
        /// </summary>
        private log4net.ILog _Logger;

        /// <summary>
        /// the Solid Edge version
        /// </summary>
        private int _SEVersion;

        /// <summary>
        /// the document to be updated
        /// </summary>
        private SolidEdgeDocument _CurrentDoc;

        /// <summary>
        /// the updater of the tool
        /// </summary>
        private Model.DocumentUpdater _DocumentUpdater ;

        #endregion

        #region BehaviorHandler Methods
        /// <summary>
        /// The InitStep of the behavior
        /// </summary>
        /// <param name="bHandler">The behavior handler</param>
        /// <returns>The state result</returns>
        public override BehaviorHandler.EStateResult InitStep(BehaviorHandler bHandler)
        {
            // Both InitStep and InitDialog fetch the logger, so _Logger is set whichever of them
            // runs first.
            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            bHandler.UserPrompt = "";
            // The updater stays null when the active document is not a draft, no template is
            // found, or the template is the document being updated; in every such case the command
            // ends without showing the dialog.
            if (_DocumentUpdater == null)
            {
                return BehaviorHandler.EStateResult.Terminate;
            }

            // The form must be visible before dialog 0 is activated; step 0 of SwitchFunction is
            // what hides it again.
            bHandler.FormHiddenBySteps = false;
            bHandler.ActivateDialog(0);

            return bHandler.SwitchState(BehaviorHandler.ESwitchTransition.NextStep, 0);
        }



        #endregion

        #region InitDialog
        /// <summary>
        /// Init all dialog depended values
        /// </summary>
        /// <param name="cmdHandler"></param>
        /// <param name="dialogIndex"></param>
        public override void InitDialog(CommandHandler cmdHandler, int dialogIndex)
        {
            base.InitDialog(cmdHandler, dialogIndex);
            _Logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

            // The version is read once here and passed into SetupUpdater, where the Teamcenter
            // loader needs it.
            _SEVersion = VALRETIATool.SolidEdgeVersion;
            // Precondition: ToolOptions must be a MyProgramOptions; otherwise po is null and
            // reading PrivateConfig throws.
            MyProgramOptions po = cmdHandler.ToolOptions as MyProgramOptions;
            ToolPrivateOptions pcfg = po.PrivateConfig;

            CommandHandler.DialogInformation di = cmdHandler.Dialogs[dialogIndex];
            // Only dialog 0 has stored geometry and an updater; any other index gets just the base
            // initialization.
            if (dialogIndex == 0)
            {
                di.DialogFloating = pcfg.ToolForm1Floating;
                di.Left = pcfg.ToolForm1Left;
                di.Top = pcfg.ToolForm1Top;
                di.Width = pcfg.ToolForm1Width;
                di.Height = pcfg.ToolForm1Height;

                View.SEUpdaterForm1 frm= cmdHandler.Dialogs[dialogIndex].Form as View.SEUpdaterForm1;

                ToolGlobalOptions globalConfig = po.GlobalConfig;

                _DocumentUpdater = SetupUpdater(cmdHandler, globalConfig, _SEVersion);

                // When setup fails, the form gets neither an Updater nor a ReplaceViewer, and
                // InitStep will terminate on the null field.
                if (_DocumentUpdater != null)
                {
                    frm.Updater = _DocumentUpdater;
                    frm.ReplaceViewer = new View.SimpleEditReplaceViewer(cmdHandler.ToolOptions as MyProgramOptions, cmdHandler.ToolNls,
                        frm.ListViewImages);
                }
            }
        }
        #endregion

        #region SaveDialog
        /// <summary>
        /// Save all dialog depended values
        /// </summary>
        /// <param name="cmdHandler"></param>
        /// <param name="dialogIndex"></param>
        /// <param name="dialogInfo"></param>
        public override void SaveDialog(CommandHandler cmdHandler, int dialogIndex, VALRETIA.ToolsBase.IDialog.DialogDisplayInformation dialogInfo)
        {
            base.SaveDialog(cmdHandler, dialogIndex, dialogInfo);
            MyProgramOptions po = cmdHandler.ToolOptions as MyProgramOptions;
            ToolPrivateOptions pcfg = po.PrivateConfig;

            CommandHandler.DialogInformation di = cmdHandler.Dialogs[dialogIndex];
            // Mirrors InitDialog field by field, so the dialog reopens with the same floating
            // state, position and size.
            if (dialogIndex == 0)
            {
                pcfg.ToolForm1Floating = di.DialogFloating;
                pcfg.ToolForm1Left = di.Left;
                pcfg.ToolForm1Top = di.Top;
                pcfg.ToolForm1Width = di.Width;
                pcfg.ToolForm1Height = di.Height;
            }
        }
        #endregion

        #region SwitchFunction
        /// <summary>
        /// SwitchFunction Initialisierung
        /// </summary>
        /// <param name="bHandler"></param>
        /// <param name="newStep"></param>
        /// <param name="switchToStep"></param>
        /// <returns></returns>
        public override BehaviorHandler.EStateResult SwitchFunction(BehaviorHandler bHandler, int newStep, ref int switchToStep)
        {
            // Steps other than 0 keep FunctionPerformed, so the command stays active; a step
            // number not handled below changes neither the form nor the prompt.
            BehaviorHandler.EStateResult rStepResult = BehaviorHandler.EStateResult.FunctionPerformed;

            switch (newStep)
            {
                case 0:
                    // Step 0 hides the form, clears the prompt and status bar, then ends the
                    // command.
                    bHandler.FormHiddenBySteps = true;
                    bHandler.UserPrompt = "";
                    ToolBaseFunctions.SetStatusBar(bHandler.Parent.SEApplication, bHandler.UserPrompt);
                    rStepResult = BehaviorHandler.EStateResult.Terminate;
                    break;

                case 1:
                    bHandler.FormHiddenBySteps = false;
                    // The prompt text comes from the "PromptMessages" section under the key
                    // "ChoseSheets" and is kept in UserPrompt so it can be restored later.
                    bHandler.UserPrompt = bHandler.Parent.ToolNls.NLTranslate("PromptMessages", "ChoseSheets");
                    ToolBaseFunctions.SetStatusBar(bHandler.Parent.SEApplication, bHandler.UserPrompt);
                    break;
            }


            return rStepResult;
        }
        #endregion

        #region DeactivateEventFunction
        /// <summary>
        /// Deactivate Function
        /// </summary>
        /// <param name="bHandler">BehaviorHandler</param>
        public override void DeactivateEventFunction(BehaviorHandler bHandler)
        {
            
        }
        #endregion

        #region ReactivateEventFunction
        /// <summary>
        /// Reactivate Function
        /// </summary>
        /// <param name="bHandler">BehaviorHandler</param>
        public override void ReactivateEventFunction(BehaviorHandler bHandler)
        {
            // Another command may have overwritten the status bar while this one was inactive, so
            // the stored prompt is shown again.
            ToolBaseFunctions.SetStatusBar(bHandler.Parent.SEApplication, bHandler.UserPrompt);
        }
        #endregion

        #region private Methods

        /// <summary>
        /// setup the updater for the document within the application
        /// </summary>
        /// <param name="cmdHandler">the parent tool handler</param>
        /// <param name="opts">the tool globle options for draft / part &amp; PMI</param>
        /// <param name="seVersion">the Solid Edge integer version number</param>
        /// <returns>the updater</returns>
        private Model.DocumentUpdater SetupUpdater(CommandHandler cmdHandler, ToolGlobalOptions opts, int seVersion)
        {
            // _CurrentDoc is kept in a field for use elsewhere; it is null if the active document
            // is not a SolidEdgeDocument.
            _CurrentDoc = cmdHandler.SEApplication.ActiveDocument as SolidEdgeDocument;
            // The updater is built before the document type is checked, but it is returned only
            // for drafts.
            Model.DocumentUpdater updater = new VALRETIA.SETool.DraftBackground.Model.DocumentUpdater(_CurrentDoc, cmdHandler.ToolNls );

#region Draft Updater

            if (cmdHandler.SEApplication.ActiveDocumentType == DocumentTypeConstants.igDraftDocument)
            {
                // The Teamcenter state of the session decides which template loader is used.
                VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.ETCMode te = VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.GetTCState(cmdHandler.SEApplication);
                Model.ITemplateLoader tcl = GetTemplateLoader(opts, cmdHandler.SEApplication, seVersion,
                    te, cmdHandler.ToolNls);


                // The caption of the message box is the command text, and the message itself comes
                // from the loader.
                if (!tcl.FindTemplate())
                {
                    System.Windows.Forms.MessageBox.Show(tcl.ErrorMessage,
                        cmdHandler.CmdDefinition.CommandText);
                    return null;
                }

                // Updating the template from its own contents is refused, because the template
                // would be both source and target.
                if (!ValidateTemplate(cmdHandler, tcl.TemplateFileName, _CurrentDoc))
                {
                    return null;
                }

                // Adds a background updater and then a property updater, each given true and the
                // global options, and attaches the located template to the chain.
                updater.AddUpdater(new VALRETIA.SETool.DraftBackground.Model.BackgroundUpdater(true, opts)).AddUpdater(new VALRETIA.SETool.DraftBackground.Model.PropertyUpdater(true, opts)).WithTemplate(tcl);
                _Logger.Info(string.Format("Added {0} Updater for Draft",updater.UpdaterCount));
            }
            else
            {
                return null;
            }
#endregion

            return updater;
        }

        private Model.ITemplateLoader GetTemplateLoader(ToolGlobalOptions opts, SolidEdgeFramework_VALRETIA.Application seApplication, int seVersion,
            VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.ETCMode tcMode, NLS toolNls)
        {
            // Unknown or file-based sessions read the template from the DraftTemplate path; every
            // other mode looks it up in Teamcenter through TCDraftTemplateFileKey.
            if (tcMode == VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.ETCMode.ModeUnknown ||
                tcMode == VALRETIA.SolidEdge.Teamcenter.SE_Teamcenter.ETCMode.ModeFilebasedSE)
            {
                return new VALRETIA.SETool.DraftBackground.Model.TemplateLoaderFileSystem(opts.DraftTemplate, toolNls);
            }
            else
                return new VALRETIA.SETool.DraftBackground.Model.TemplateLoaderTeamcenter(seApplication, seVersion,
                    tcMode, opts.TCDraftTemplateFileKey, toolNls);
        }

        /// <summary>
        /// check that the template is not the document to be updated
        /// </summary>
        /// <param name="templateName"></param>
        /// <param name="currentDocument"></param>
        /// <returns></returns>
        private bool ValidateTemplate(CommandHandler cmdHandler, string templateName, SolidEdgeDocument currentDocument)
        {
            // string.Equals is ordinal and case-sensitive, so "C:\T\a.dft" and "c:\t\a.dft" count
            // as different files and pass this check.
            if (currentDocument.FullName.Equals(templateName))
            {
                System.Windows.Forms.MessageBox.Show(cmdHandler.ToolNls.NLTranslate("MessageText", "TemplateIsOpened", templateName),
                        cmdHandler.CmdDefinition.CommandText);
                return false;
            }

            return true;
        }

        #endregion


    }
}
