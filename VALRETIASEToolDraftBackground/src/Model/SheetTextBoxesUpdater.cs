/*
 * For each work sheet, finds text boxes on its background sheet (lying directly on it, inside
 * block occurrences and inside configured groups) whose text carries key tokens. It reads a value
 * for each key from an IValueReader and creates or updates a work-sheet text box with the keys
 * replaced, tagging that box with an attribute that holds the background box's name. The
 * background originals are moved to a background layer or have their group hidden, and that layer
 * can also be hidden. Afterwards, work-sheet boxes whose tag was not seen in this pass, or whose
 * tag repeats, are deleted. The counting methods use the same filters and change nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using log4net;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.ToolsBase;
using VALRETIA.SolidEdge.Model;

namespace VALRETIA.SETool.DraftBackground.Model
{
    class SheetTextBoxesUpdater : IUpdatebleSheetTexts
    {
        readonly bool _Enabled;
        readonly ILog _Logger;
        /// <summary>
        /// Attribute in the "PBUTBTInfo" list that stores the background box name on each
        /// work-sheet box. The same list name is written out in DeleteOrphanedElements,
        /// UpdateWorksheetElements and SetAttribute, so all of them must match.
        /// </summary>
        readonly string _AttributeNameElementName = "TemplateName";
        /// <summary>
        /// The pattern filter and the pattern replacer are built from these same three markers, so
        /// the boxes that are selected and the tokens that are replaced follow one syntax, of the
        /// kind shown in the doc comment further down.
        /// </summary>
        readonly string TextPrefix = "%[_TBT_";
        readonly string TextPrefixStart = "%[";
        readonly string TextEnd = "]";
        IValueReader _ValueReader;
        TextBoxTextPatternFilter _PatternFilter;
        ValuePatternReplacer _PatternReplacer;
        TextBoxGroupFilter _GroupFilter;
        ValueGroupReplacer _GroupReplacer;
        /// <summary>
        /// Layer that receives the generated work-sheet boxes.
        /// </summary>
        readonly string _WorksheetLayerName;
        /// <summary>
        /// Layer that receives background boxes lying directly on a sheet or inside a block
        /// occurrence.
        /// </summary>
        readonly string _BackgroundLayerName;
        readonly string _DefaultValue;

        internal SheetTextBoxesUpdater ( IValueReader valueReader, ToolGlobalOptions gOpts )
		{
            _Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            _Enabled = gOpts.EnableTextBoxProcessing;

            // When disabled, the constructor stops here and leaves the reader, filters, replacers
            // and layer names null. UpdateSheetTexts and BackgroundTemplateTextsCount return at
            // once, and ChangeDocument uses ?. on the null reader.
            if ( !_Enabled )
            {
                _Logger.Info("Disabled");
                return;
            }

            _WorksheetLayerName = gOpts.TextBoxWorkSheetLayerName;
            _BackgroundLayerName = gOpts.TextBoxBackgroundSheetLayerName;
            BackgroundGroupNames = gOpts.TextBoxSearchGroups;
            // Inserted for any key that has no value.
            _DefaultValue = gOpts.TextBoxErrorText;
            _PatternFilter = new TextBoxTextPatternFilter( TextPrefix, TextPrefixStart, TextEnd );
            _PatternReplacer = new ValuePatternReplacer( TextPrefix, TextPrefixStart, TextEnd );
            _GroupFilter = new TextBoxGroupFilter( BackgroundGroupNames );
            _GroupReplacer = new ValueGroupReplacer( BackgroundGroupNames );

            _ValueReader = valueReader;

            _Logger.Info( "New TextBoxes Updater" );
        }

        public List<string> BackgroundGroupNames { get; private set; }

        /// <summary>
        /// Read by HideBackgroundElements. When it is true, the background layer on the background
        /// sheet is hidden as well.
        /// </summary>
        public bool DoHideBackgroundText { get; set; }


        #region IUpdatebleSheetTexts

        public void UpdateSheetTexts ( Sheet sheet )
        {
            if ( !_Enabled ) return;

            _Logger.Info( "Update TextBoxes on sheet '" + sheet.Name + "'" );

            // Names from all three sources are gathered before DeleteOrphanedElements runs, so a
            // work-sheet box tied to any of them survives.
            List<string> backgroundElementNames = new List<string>();
            backgroundElementNames.AddRange( ProcessTextsFromBackground( sheet ) );
            backgroundElementNames.AddRange( ProcessTextsFromBlockOccurrences( sheet ) );
            backgroundElementNames.AddRange( ProcessTextsFromBackgroundGroups( sheet ) );
            DeleteOrphanedElements( sheet, backgroundElementNames );
        }

        /// <summary>
        /// Uses the same three sources as UpdateSheetTexts but only counts. For example, 2 matching
        /// boxes on the background, 1 in each of 2 block occurrences and 1 in the groups give 5.
        /// </summary>
        public int BackgroundTemplateTextsCount ( Sheet sheet )
        {
            int textTemplateCount = 0;

            if ( !_Enabled ) return textTemplateCount;

            _Logger.Info( "Count TextBox templates for sheet '" + sheet.Name + "'" );

            textTemplateCount += CountBackgroundSheetTemplates( sheet, _PatternFilter );
            textTemplateCount += CountBackgroundBlockOccurrenceTemplates( sheet, _PatternFilter );
            textTemplateCount += CountBackgroundSheetGroupTemplates( sheet, _GroupFilter );

            _Logger.Info( $"{textTemplateCount} TextBox templates for sheet '{sheet.Name}'" );

            return textTemplateCount;
        }

        public void ChangeDocument ( DraftDocument seDocument )
        {
           _ValueReader?.ChangeDocument( seDocument );
        }

        #endregion IUpdatebleSheetTexts


        #region private methods

        private List<string> ProcessTextsFromBackground( Sheet sheet )
        {
            Dictionary<string, string> valueDict;
            List<TextBox> backgroundElements = GetBackgroundTexts( sheet, null, _PatternFilter );
            valueDict = GetValuesDictionary( backgroundElements, sheet.Name, _PatternReplacer );
            return CreateSheetElementsFromList( sheet, null, backgroundElements, valueDict, _PatternReplacer );
        }


        /// <summary>
        /// Group boxes use the group filter and replacer and have no block occurrence, so their
        /// positions are taken as they are.
        /// </summary>
        private List<string> ProcessTextsFromBackgroundGroups ( Sheet sheet )
        {
            Dictionary<string, string> valueDict;
            List<TextBox> backgroundElements = GetBackgroundTextsGroups( sheet, _GroupFilter );
            valueDict = GetValuesDictionary( backgroundElements, sheet.Name, _GroupReplacer );
            return CreateSheetElementsFromList( sheet, null, backgroundElements, valueDict, _GroupReplacer );
        }
        private List<string> ProcessTextsFromBlockOccurrences( Sheet sheet )
        {
            Dictionary<string, string> valueDict;
            List<string> elementNames = new List<string>();

            // Returns an empty list when the sheet has no background. Each occurrence gets its own
            // value dictionary and its own read of the values.
            BlockOccurrences blockOccs = sheet.Background?.BlockOccurrences;
            if ( blockOccs == null ) return elementNames;
            foreach ( BlockOccurrence blockOcc in blockOccs )
            {
                List<TextBox> backgroundElements = GetBackgroundTexts( sheet, blockOcc, _PatternFilter );
                valueDict = GetValuesDictionary( backgroundElements, sheet.Name, _PatternReplacer );
                elementNames.AddRange( CreateSheetElementsFromList( sheet, blockOcc, backgroundElements, valueDict, _PatternReplacer ) );
            }

            return elementNames;
        }

        private int CountBackgroundSheetTemplates( Sheet sheet, IElementFilter elementFilter )
        {
            return GetBackgroundTexts(sheet, null, elementFilter).Count;
        }
        private int CountBackgroundBlockOccurrenceTemplates( Sheet sheet, IElementFilter elementFilter )
        {
            BlockOccurrences blockOccs = sheet.Background?.BlockOccurrences;
            if ( blockOccs == null ) return 0;
            int templateTextCount = 0;
            foreach ( BlockOccurrence blockOcc in blockOccs )
            {
                List<TextBox> backgroundElements = GetBackgroundTexts( sheet, blockOcc, elementFilter );
                templateTextCount += backgroundElements.Count;
            }
            return templateTextCount;
        }
        private int CountBackgroundSheetGroupTemplates( Sheet sheet, IElementFilter elementFilter )
        {
            List<TextBox> backgroundElements = GetBackgroundTextsGroups( sheet, elementFilter );
            return backgroundElements.Count;
        }

        /// <summary>
        /// With a block occurrence the boxes come from its block view; otherwise they come from the
        /// background sheet itself. A missing background sheet passes null to the filter. Only
        /// items the filter yields that are TextBox objects are kept.
        /// </summary>
        private List<TextBox> GetBackgroundTexts( Sheet sheet, BlockOccurrence blockOcc, IElementFilter elementFilter )
        {
            List<TextBox> backgroundElements = new List<TextBox>();

            Sheet backgroundSheet = sheet.Background;
            TextBoxes backgroundTextBoxes = null;

            string label = "";
            if ( blockOcc != null )
            {
                _Logger.Debug( $"Get TextBoxes in block occurrence of '{blockOcc.Block.Name}' on background '{backgroundSheet.Name}' " );
				label = " in Block Occurrence";
                backgroundTextBoxes = blockOcc.BlockView.TextBoxes;
            }
            else
            {
				_Logger.Debug( $"Get TextBoxes on background sheet '{backgroundSheet?.Name}'" );
				label = " on sheet";
                backgroundTextBoxes = backgroundSheet?.TextBoxes as TextBoxes;
            }
            foreach ( var item in elementFilter.FilterElements( backgroundTextBoxes, sheet.Name ) )
            {
                if ( item is TextBox )
                    backgroundElements.Add( item as TextBox );
            }
            _Logger.Debug( $"Found {backgroundElements.Count} background elements"+ label );
            return backgroundElements;
        }
        private List<TextBox> GetBackgroundTextsGroups ( Sheet sheet, IElementFilter elementFilter )
        {
            List<TextBox> backgroundElements = new List<TextBox>();

            Sheet backgroundSheet = sheet.Background;
            Groups backgroundGroups = null;

            _Logger.Debug( $"Get Groups on background sheet '{backgroundSheet?.Name}'" );
            backgroundGroups = backgroundSheet?.Groups as Groups;

            // Only items that are TextBox instances are added, so this list holds no null entries.
            foreach ( var item in elementFilter.FilterElements( backgroundGroups, sheet.Name ) )
            {
                if ( item is TextBox )
                    backgroundElements.Add( item as TextBox );
            }
            return backgroundElements;
        }
        /// <summary>
        /// Collects each distinct value-source key once, with a null placeholder that ReadValues
        /// fills later. Keys come from GetValueSourceKeysFromText with the sheet name, and
        /// UpdateWorksheetElements looks them up through KeyToValueSourceKey with the same sheet
        /// name. Both must produce the same string, or the default text is used.
        /// </summary>
        private Dictionary<string, string> GetValuesDictionary( List<TextBox> backgroundElements, string sheetName, IValueByKeyReplacer valueReplacer )
        {
            Dictionary<string, string> result = new Dictionary<string, string>();
            foreach ( TextBox textBox in backgroundElements )
            {
                foreach ( var keyStr in valueReplacer.GetValueSourceKeysFromText( textBox, sheetName ) )
                {
                    if ( !result.ContainsKey( keyStr ) )
                        result.Add( keyStr, null );
                }
            }

            return result;
        }

        /// <summary>
        /// Erzeugt Schriftfelder wo Backrgound überschrieben werden kann;
        /// Schriftfelder erhalten die Startformatierung des entsprechenden Bachground Schriftfeldes
        /// hinter Schluesselwortern wie %[_TBT_Schluesselwort]
        /// wird der ausgelesene Wert eingefügt.
        /// Von dem Schriftfeld wird eine ArtibuteDefinition repräsentiert mit dem Namen des Backgroundschriftfeldes
        /// um den Bezug für Update wieder herstellen zu können
        /// Die benötigten Werten Schlüssel werden aus den Hintergrundschriftfeldern extraiert. 
        /// </summary>
        /// <param name="sheet"></param>
        /// <param name="backgroundElements"></param>
        private List<string> CreateSheetElementsFromList( Sheet sheet, BlockOccurrence blockOcc, List<TextBox> backgroundElements, Dictionary<string, string> valueDict, IValueByKeyReplacer valueReplacer )
        {
            List<string> elementNames = new List<string>();
            // An empty list returns before any values are read or layers touched.
            if ( backgroundElements.Count == 0 ) return elementNames;

            _Logger.Debug( $"Create {backgroundElements.Count} sheet elements." );

            // Every background element's name is returned, even one whose text holds no key, so an
            // existing work-sheet box tagged with it is not deleted.
            foreach ( var backgroundElement in backgroundElements )
            {
                elementNames.Add( backgroundElement.get_Name() );
            }
            // Values must be read before UpdateWorksheetElements, which looks them up in
            // valueDict. Hiding the originals comes first as well.
            ReadValues( valueDict, _ValueReader );
            HideBackgroundElements( sheet, backgroundElements, blockOcc );
            UpdateWorksheetElements( sheet, backgroundElements, blockOcc, valueDict, valueReplacer );

            return elementNames;
        }

        /// <summary>
        /// Scans work-sheet boxes that carry a TemplateName tag in the PBUTBTInfo list. A tag
        /// missing from backgroundElementNames marks the box for deletion. So does every box after
        /// the first with the same tag; that first box is also the one FindFirstTextBoxByAttribute
        /// picks. For example, boxes tagged T1, T9 and T1 with names [T1] lose the T9 box and the
        /// second T1 box.
        /// </summary>
        private void DeleteOrphanedElements( Sheet sheet, List<string> backgroundElementNames )
        {
            TextBoxes sheetTextBoxes = sheet.TextBoxes as TextBoxes;
            List<TextBox> textBoxesToBeDeleted = new List<TextBox>();
            List<string> processedElements = new List<string>();
            SEAttributes seAttrs = new SEAttributes() { AttributeListName = "PBUTBTInfo" };
            foreach ( TextBox textBox in sheetTextBoxes )
            {
                if ( seAttrs.get_AttributesCount( textBox ) == 0 )
                    continue;

                string elementName = seAttrs.GetAttributeByName( textBox, _AttributeNameElementName );
                if ( elementName == null )
                    continue;

                if ( !backgroundElementNames.Contains( elementName ) )
                {
                    textBoxesToBeDeleted.Add( textBox );
                    continue;
                }

                if ( processedElements.Contains( elementName ) )
                {
                    textBoxesToBeDeleted.Add( textBox );
                    continue;
                }

                processedElements.Add( elementName );
            }

            // Deletion waits until enumeration has ended, so the TextBoxes collection is not
            // changed while it is being walked.
            foreach ( TextBox textBox in textBoxesToBeDeleted )
            {
                textBox.Delete();
            }
        }


        /// <summary>
        /// Liest Werte für eine Schlüsselworten ein und schreibt diese in der Liste valDict<string, string> 
        /// Kann ein Wert für ein Schlüsselworten nicht ermittelt werden, wird der Wert auf null nicht verändert
        /// </summary>
        /// <param name="valDict"></param>
        /// <param name="valueReader"></param>
        /// <returns>Return the values</returns>
        private List<string> ReadValues( Dictionary<string, string> valDict, IValueReader valueReader )
        {
            List<string> result = new List<string>();
            // ToList takes a snapshot so entries can be overwritten inside the loop. Whatever the
            // reader returns is stored, null included, and UpdateWorksheetElements later inserts
            // _DefaultValue for a null.
            foreach ( var pair in valDict.ToList() )
            {
                string value = valueReader.ReadValueByName( pair.Key );
                valDict[pair.Key] = value;
                result.Add( value );
                _Logger.Info( "New value for BG " + pair.Key + "='" + value + "'" );
            }
            return result;
        }

        /// <summary>
        /// Boxes in a block occurrence are first moved to the background layer within that
        /// occurrence. After that, a box whose parent is a Group hides the whole group, and a box
        /// lying directly on a sheet moves to the background layer; a box with any other parent
        /// gets neither.
        /// </summary>
        private void HideBackgroundElements( Sheet sheet, List<TextBox> bgTextBoxes, BlockOccurrence blockOcc )
        {
            LayerHelper bgLayerHelper = new LayerHelper( _BackgroundLayerName );
            if ( blockOcc != null )
            {
                foreach ( TextBox bgTextBox in bgTextBoxes )
                {
                    bgLayerHelper.MoveToLayer( blockOcc, bgTextBox );
                }
            }
            foreach ( TextBox bgTextBox in bgTextBoxes )
            {
                Group bgGroup = bgTextBox.Parent as Group;
                if ( bgGroup != null )
                {
                    bgGroup.Visible = false;
                }
                else if ( bgTextBox.Parent is Sheet )
                {
                    bgLayerHelper.MoveToLayer( bgTextBox );
                }
            }

            // The layer is hidden only on request, and only while the background is shown.
            if ( !DoHideBackgroundText ) return;

            _Logger.Debug( "Hide existing background TextBoxes" );
            // Das Hintergrundschriftfeld wird auf unsichtbar geschaltet
            if ( sheet.BackgroundVisible )
            {
                bgLayerHelper.HideLayer( sheet.Background );
            }
        }
        private void UpdateWorksheetElements( Sheet sheet, List<TextBox> bgTextBoxes, BlockOccurrence blockOcc, Dictionary<string, string> valueDict, IValueByKeyReplacer valueReplacer )
        {
            if ( valueDict == null )
                return;
            LayerHelper shInfoLayerHelper = new LayerHelper( _WorksheetLayerName );
            shInfoLayerHelper.LayerLocatable( sheet, false );

            TextBox shInfoTextBox;
            for ( int i = 0; i < bgTextBoxes.Count; i++ )
            {
                // The background text is the source on every run, so tokens are replaced afresh
                // each time instead of in the already-filled work-sheet text.
                string userText = bgTextBoxes[i].Text;
                List<string> keysInText = valueReplacer.GetKeysFromText( bgTextBoxes[i] );
                // A box without key tokens gets no work-sheet counterpart.
                if ( keysInText.Count == 0 )
                    continue;


                // An existing box tagged with this background box's name is reused, so repeated
                // runs update it rather than create duplicates.
                shInfoTextBox = FindFirstTextBoxByAttribute( sheet, "PBUTBTInfo", bgTextBoxes[i].get_Name() );
                if ( shInfoTextBox == null )
                {
                    shInfoTextBox = CreateNewTextBox( sheet, bgTextBoxes[i], blockOcc );
                }

                // The box is null when CreateNewTextBox failed, and the background box is then
                // skipped.
                if ( shInfoTextBox != null )
                {
                    string resultText = userText;
                    foreach ( var keyToken in keysInText )
                    {
                        string tmpVal = "";
                        // Wert wird in Text eingesetzt
                        valueDict.TryGetValue( valueReplacer.KeyToValueSourceKey( keyToken, sheet.Name ), out tmpVal );
                        if ( tmpVal == null )
                            tmpVal = _DefaultValue;
                        resultText = valueReplacer.ReplaceKeyTexts( resultText, keyToken, tmpVal );
                    }
                    _Logger.Info( "Update value for BG " + bgTextBoxes[i].get_Name() + ": '" + userText + "'=>'" + resultText + "'" );
                    shInfoTextBox.Text = resultText;
                    // Formatting, position and size follow the background box on every run, not
                    // only when the box is created.
                    CopyElementProperties( shInfoTextBox, bgTextBoxes[i] );
                    SetPositionAndSize( shInfoTextBox, blockOcc, bgTextBoxes[i] );
                    // This tag is what FindFirstTextBoxByAttribute and DeleteOrphanedElements
                    // later match on.
                    SetAttribute( shInfoTextBox, "PBUTBTInfo", _AttributeNameElementName, bgTextBoxes[i].get_Name() );

                    shInfoLayerHelper.MoveToLayer( shInfoTextBox );
                }
            }
        }

        private void SetAttribute( TextBox textBox, string attributeSetName, string attributeName, string attributeValue )
        {
            SEAttributes seAttrs = new SEAttributes() { AttributeListName = attributeSetName };
            seAttrs.SetAttributeByName( textBox, attributeName, attributeValue );
        }

        /// <summary>
        /// Returns null for a null sheet, an empty list name or element name, or a sheet without
        /// TextBoxes. Otherwise it returns the first box, in enumeration order, whose TemplateName
        /// attribute in the given list equals elementName.
        /// </summary>
        private TextBox FindFirstTextBoxByAttribute( Sheet sheet, string attributeSetName, string elementName )
        {
            TextBox result = null;
            if ( sheet == null )
                return null;
            if ( string.IsNullOrEmpty( attributeSetName ) || string.IsNullOrEmpty( elementName ) )
                return null;
            if ( sheet.TextBoxes == null ) return null;
            TextBoxes sheetTextBoxes = sheet.TextBoxes as TextBoxes;
            SEAttributes seAttrs = new SEAttributes() { AttributeListName = attributeSetName };
            foreach ( TextBox textBox in sheetTextBoxes )
            {
                if ( seAttrs.get_AttributesCount( textBox ) == 0 )
                    continue;
                if ( seAttrs.GetAttributeByName( textBox, _AttributeNameElementName ).Equals( elementName ) )
                {
                    result = textBox;
                    _Logger.Debug( "Found existing TextBox '" + result.get_Name() + "' (Background Element Name: " + elementName + ")" );
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// Erzeuge ein neues Schriftfeld am gleichen Platz wie BackgroundBox
        /// </summary>
        /// <param name="sheet"></param>
        /// <param name="bgTextBox"></param>
        /// <returns></returns>
        private TextBox CreateNewTextBox( Sheet sheet, TextBox bgTextBox, BlockOccurrence blockOcc )
        {
            _Logger.Debug( "Create new TextBox" );
            TextBoxes shInfoTextBoxes = null;
            TextBox shInfoTextBox = null;
            // Any exception is swallowed and null is returned, which makes the caller skip this
            // background box.
            try
            {
                double x, y, rot;
                bgTextBox.GetOrigin( out x, out y, out rot );
                _Logger.Debug( "origin: " + PointToString( x, y ).ToString() );
                shInfoTextBoxes = sheet.TextBoxes as TextBoxes;
                // The origin serves as the top-left corner, and the box spans the width to the
                // right and the height downward. For example, origin (0.1, 0.2) with width 0.05
                // and height 0.01 gives corners (0.1, 0.2) and (0.15, 0.19). For block occurrences
                // these are block-view coordinates, and SetPositionAndSize moves the box
                // afterwards.
                shInfoTextBox = shInfoTextBoxes.AddByTwoPoints( x, y, 0, x + bgTextBox.Width, y - bgTextBox.Height, 0 );
            }
            catch ( Exception )
            {
            }
            ToolBaseFunctions.ReleaseCOM( shInfoTextBoxes );
            return shInfoTextBox;
        }

        /// <summary>
        /// Used for log text only. Coordinates are scaled by 1000 and shown to one decimal, so
        /// x=0.1234 gives "x=123.4".
        /// </summary>
        private object PointToString( double x, double y )
        {
            return string.Format( "x={0:0.0},y={1:0.0}", x * 1000, y * 1000 );
        }

        /// <summary>
        /// Copies alignment, border and font settings only. Text, position and size are set by the
        /// other steps in UpdateWorksheetElements.
        /// </summary>
        private void CopyElementProperties( TextBox targetTextBox, TextBox templateTextBox )
        {
            targetTextBox.HorizontalAlignment = templateTextBox.HorizontalAlignment;
            targetTextBox.VerticalAlignment = templateTextBox.VerticalAlignment;
            targetTextBox.TextControlType = templateTextBox.TextControlType;

            targetTextBox.BorderType = templateTextBox.BorderType;
            targetTextBox.BorderLineColor = templateTextBox.BorderLineColor;
            targetTextBox.BorderLineStyle = templateTextBox.BorderLineStyle;
            targetTextBox.BorderLineWidth = templateTextBox.BorderLineWidth;
            targetTextBox.BorderOffset = templateTextBox.BorderOffset;

            targetTextBox.Edit.Name = templateTextBox.Edit.Name; // Schrifttyp
            targetTextBox.Edit.Font = templateTextBox.Edit.Font; // Schrifttyp
            targetTextBox.Edit.TextSize = templateTextBox.Edit.TextSize; // Schriftgröße
            targetTextBox.Edit.Bold = templateTextBox.Edit.Bold; // fett
            targetTextBox.Edit.Italic = templateTextBox.Edit.Italic; // kursiv
            targetTextBox.Edit.Color = templateTextBox.Edit.Color; // Farbe
        }

        private void SetPositionAndSize( TextBox targetTextBox, BlockOccurrence blockOcc, TextBox templateTextBox )
        {
            double x, y, rot;
            templateTextBox.GetOrigin( out x, out y, out rot );

            double xTarget = x;
            double yTarget = y;

            // Block-view coordinates are mapped to sheet coordinates through the occurrence. Boxes
            // lying directly on the background keep their origin.
            if ( blockOcc != null )
            {
                blockOcc.BlockViewToOccurrence( x, y, ref xTarget, ref yTarget );
            }

            // Rotation is set to 0, whatever the rotation of the background box.
            targetTextBox.SetOrigin( xTarget, yTarget, 0 );

            targetTextBox.Width = templateTextBox.Width;
            targetTextBox.Height = templateTextBox.Height;
        }

        #endregion private methods

    }
}
