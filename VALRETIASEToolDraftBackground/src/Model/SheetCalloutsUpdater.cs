using System;
using System.Collections.Generic;
using System.Linq;
using log4net;
using log4net.Config;
using SolidEdgeFrameworkSupport_VALRETIA;
using VALRETIA.SolidEdge;
using VALRETIA.SolidEdge.Model;
using VALRETIA.ToolsBase;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeDraft_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
	class SheetCalloutsUpdater : IUpdatebleSheetTexts
	{
		/// <summary>
		/// Option IsEnabled
		/// </summary>
		private readonly bool _Enabled;

		/// <summary>Logging system</summary>
		private readonly ILog _Logger;

		private IValueReader _ValueReader;

		private CalloutTextPatternFilter _PatternFilter;

		private ValuePatternReplacer _PatternReplacer;

		private readonly string _WorksheetLayerName;
		private readonly string _BackgroundLayerName;
		private readonly string _DefaultValue;

		/// <summary>VALRETIA AttributeSet name with string type attribute 'ElementName'</summary>
		/// <remarks>Bgkgr.SET : AttributeName 'TemplateName'</remarks>

		private readonly string _AttributeNameElementName = "TemplateName";
		/// <summary>
		/// The same prefix, start and end markers go to both the filter and the replacer, so the
		/// templates that are found and the keys that are replaced follow one syntax.
		/// </summary>
		private readonly string TextPrefix = "%[_TBT_";
		private readonly string TextPrefixStart = "%[";
		private readonly string TextEnd = "]";

		internal SheetCalloutsUpdater(IValueReader valueReader, ToolGlobalOptions gOpts)
		{
			_Logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
			_Enabled = gOpts.EnableCalloutProcessing;
			// When disabled, the layer names, filter, replacer and value reader stay unset, so
			// every public method except ChangeDocument returns before touching them, and
			// ChangeDocument checks the reader for null.
			if (!_Enabled)
			{
				_Logger.Info("Disabled");
				return;
			}

			_WorksheetLayerName = gOpts.CalloutWorkSheetLayerName;
			_BackgroundLayerName = gOpts.CalloutBackgroundSheetLayerName;
			_DefaultValue = gOpts.CalloutErrorText;

			_PatternFilter = new CalloutTextPatternFilter(TextPrefix, TextPrefixStart, TextEnd);
			_PatternReplacer = new ValuePatternReplacer(TextPrefix, TextPrefixStart, TextEnd);
			_ValueReader = valueReader;

			_Logger.Info("New Callout Updater");
		}

		/// <summary>
		/// Update doc with new values from value reader
		/// </summary>
		/// <param name="sheet">cointext</param>
		public void UpdateSheetTexts(Sheet sheet)
		{
			if (!_Enabled)
			{
				return;
			}

			_Logger.Info("Update Callouts on sheet '" + sheet.Name + "'");

			//### Process DrawingBalloons ###
			//copy balloons, update and delete afterwards
			List<string> calloutTexts = new List<string>();
			calloutTexts.AddRange(ProcessCalloutsFromBackground(sheet));
			calloutTexts.AddRange(ProcessCalloutsFromBlockOccurrences(sheet));
			// Deletion runs only after both passes, because the list of names must hold templates
			// from the background sheet and from every block occurrence. Deleting earlier would
			// remove copies that belong to the other source.
			DeleteOrphanedElements(sheet, calloutTexts);
		}

		/// <summary>
		/// Count all backgroud Calloutss in sheet and blockoccurrences
		/// </summary>
		/// <param name="sheet"></param>
		/// <returns></returns>
		public int BackgroundTemplateTextsCount(Sheet sheet)
		{
			int counter = 0;

			if (!_Enabled)
			{
				return counter;
			}

			_Logger.Info("Count Callout templates for sheet '" + sheet.Name + "'");

			// The count uses the same filter as the processing passes, so it matches the number of
			// templates that get worksheet copies.
			counter += CountBackgroundSheetTemplates(sheet, _PatternFilter);
			counter += CountBackgroundBlockOccurrenceTemplates(sheet, _PatternFilter);

			_Logger.Info(string.Format("{0} Callout templates for sheet '{1}'", counter, sheet.Name));
			return counter;
		}

		/// <summary>
		/// Update COM object for value reader for page
		/// </summary>
		/// <param name="seDocument"></param>
		public void ChangeDocument(DraftDocument seDocument)
		{
			if (_ValueReader != null)
			{
				_ValueReader.ChangeDocument(seDocument);
			}
		}
		public bool DoHideBackgroundText { get; set; }

		/// <summary>
		/// process background sheet callouts
		/// </summary>
		/// <param name="sheet"></param>
		private List<string> ProcessCalloutsFromBackground(Sheet sheet)
		{
			// Keys start with null values and are filled later by ReadValues. A key that is never
			// filled falls back to the error text.
			Dictionary<string, string> valueDict; //reverse lookup
			List<Balloon> calloutsBackground = GetBackgroundCallouts(sheet, null, _PatternFilter);
			valueDict = GetValuesDictionary(calloutsBackground, sheet.Name, _PatternReplacer);

			return CreateSheetElementsFromList(sheet, null, calloutsBackground, valueDict, _PatternReplacer);
		}

		/// <summary>
		/// process background blockoccurece callouts
		/// </summary>
		/// <param name="sheet"></param>
		private List<string> ProcessCalloutsFromBlockOccurrences(Sheet sheet)
		{
			Dictionary<string, string> valueDict; //reverse lookup
			List<string> processedElements = new List<string>();

			// With no background or no block occurrences, nothing is processed and the returned
			// name list is empty.
			BlockOccurrences blockOccurences = sheet.Background?.BlockOccurrences;
			if (blockOccurences == null)
			{
				return processedElements;
			}
			foreach (BlockOccurrence blockOcc in blockOccurences)
			{
				List<Balloon> calloutsBackground = GetBackgroundCallouts(sheet, blockOcc, _PatternFilter);
				valueDict = GetValuesDictionary(calloutsBackground, sheet.Name, _PatternReplacer);

				processedElements.AddRange(CreateSheetElementsFromList(sheet, blockOcc, calloutsBackground, valueDict, _PatternReplacer));
			}
			return processedElements;
		}

		/// <summary>
		/// count drofting balloons only
		/// </summary>
		/// <param name="sheet"></param>
		/// <param name="elementFilter"></param>
		private int CountBackgroundSheetTemplates(Sheet sheet, IElementFilter elementFilter)
		{
			var BackgroundElements = GetBackgroundCallouts(sheet, null, elementFilter);
			return BackgroundElements.Count;
		}

		/// <summary>
		/// count drafting balloons and blockocc
		/// </summary>
		/// <param name="sheet"></param>
		/// <param name="elementFilter"></param>
		private int CountBackgroundBlockOccurrenceTemplates(Sheet sheet, IElementFilter elementFilter)
		{
			BlockOccurrences blockOccurences = sheet.Background?.BlockOccurrences;
			if (blockOccurences == null)
			{
				return 0;
			}
			//determinign number of background balloons for later paste the same ammount of sheet callouts
			int calloutsCounter = 0;

			foreach (BlockOccurrence blockOcc in blockOccurences)
			{
				List<Balloon> BackgroundElements = GetBackgroundCallouts(sheet, blockOcc, elementFilter);
				calloutsCounter += BackgroundElements.Count;
			}
			return calloutsCounter;
		}
		/// <summary>
		/// Get all backgroudn elements from sheet
		/// </summary>
		/// <param name="sheet">active sheet</param>
		/// <returns></returns>
		private List<Balloon> GetBackgroundCallouts(Sheet sheet, BlockOccurrence blockOcc, IElementFilter elementFilter)
		{
			List<Balloon> calloutTexts = new List<Balloon>();

			Sheet bgSheet = sheet.Background;
			Balloons balloons = null;
			string describeText = "";	//to show user for debugging
			if (blockOcc != null)
			{
				//### BlockOccurrences
				_Logger.Debug("Get Callouts in block occurrence of '" + blockOcc.Block.Name + "' on background '" + bgSheet.Name + "' ");
				describeText = " in Block Occurrence";
				balloons = blockOcc.BlockView.Balloons;
			}
			else
			{
				//### DrawingBalloons
				_Logger.Debug("Get Callouts on background sheet '" + bgSheet?.Name + "'");
				describeText = " on sheet";
				balloons = bgSheet?.Balloons as Balloons;
			}

			// The filter may return objects that are not balloons, and these are skipped.
			foreach (object balloon in elementFilter.FilterElements(balloons, sheet.Name))
			{
				if (balloon is Balloon)
				{
					calloutTexts.Add(balloon as Balloon);
				}
			}
			_Logger.Debug(string.Format("Found {0} background elements{1}", calloutTexts.Count, describeText));
			return calloutTexts;
		}

		/// <summary>
		/// Generate dictionary based on same key-strings that are found
		/// </summary>
		/// <param name="backgroundElements">all backgroudn elements in sheet</param>
		/// <param name="sheetName">sheet name</param>
		/// <param name="valueReplacer"></param>
		/// <returns></returns>
		private Dictionary<string, string> GetValuesDictionary(List<Balloon> backgroundElements, string sheetName, IValueByKeyReplacer valueReplacer)
		{
			Dictionary<string, string> valueDict = new Dictionary<string, string>();

			//bind keys to value
			foreach (Balloon element in backgroundElements)
			{
				//determine if sheet elements are registered in the dictionary
				foreach (var key in valueReplacer.GetValueSourceKeysFromText(element, sheetName))
				{
					//binding non existing key-> add key with null/empty binding
					if (!valueDict.ContainsKey(key))
					{
						// Each key is added once even if several templates use it, so the value
						// reader is asked only once per key.
						valueDict.Add(key, null);
					}
				}
			}
			return valueDict;
		}

		/// <summary>
		/// Create worksheet callouts and set text value
		/// </summary>
		/// <param name="sheet"></param>
		/// <param name="BackgroundElements"></param>
		/// <param name="valueDict"></param>
		private List<string> CreateSheetElementsFromList(Sheet sheet, BlockOccurrence blockOcc, List<Balloon> BackgroundElements, Dictionary<string, string> valueDict, IValueByKeyReplacer valueReplacer)
		{
			//### Heading1(Create/update worksheet TDZ from background ES=TDZ)"
			List<string> excludeList = new List<string>();
			if (BackgroundElements.Count == 0)
			{
				return excludeList;
			}

			//value source mode
			_Logger.Debug(string.Format("Create {0} sheet elements.", BackgroundElements.Count));

			foreach (Balloon element in BackgroundElements)
			{
				// Every template name is kept, even one that has no keys or whose copy cannot be
				// created. This keeps DeleteOrphanedElements from removing a worksheet callout
				// that still has a template.
				excludeList.Add(element.get_Name(System.Type.Missing));
			}

			// Values are read before the worksheet texts are built, because
			// UpdateWorksheetElements only looks them up in the dictionary.
			ReadValues(valueDict, _ValueReader);

			//### Heading2(Hide background elements depending on layer name)
			HideBackgroundElements(sheet, BackgroundElements, blockOcc);

			//update existing texts to current value
			UpdateWorksheetElements(sheet, BackgroundElements, blockOcc, valueDict, valueReplacer);
			return excludeList;
		}

		/// <summary>
		/// Delete Callouts which are not more nessessary.
		/// </summary>
		/// <param name="sheet"></param>
		/// <param name="backgroundElementNames"></param>
		private void DeleteOrphanedElements(Sheet sheet, List<string> backgroundElementNames)
		{
			Balloons wsBalloons = sheet.Balloons as Balloons;
			List<Balloon> balloonsToDelete = new List<Balloon>();
			List<string> foundElements = new List<string>();
			SEAttributes attributeSet = new SEAttributes();
			attributeSet.AttributeListName = "PBUTBTInfo";

			foreach (Balloon balloon in wsBalloons)
			{
				// Only balloons with Callout set that carry the PBUTBTInfo attribute set are
				// counted as generated copies. Other balloons and copies without a stored name are
				// never deleted.
				if (balloon.Callout != 0 && attributeSet.get_AttributesCount(balloon) > 0)
				{
					string elementName = attributeSet.GetAttributeByName(balloon, _AttributeNameElementName);
					if (elementName == null)
					{
						continue;
					}

					//test if stored element name is contained in the background element
					if (!backgroundElementNames.Contains(elementName))
					{
						// A copy whose template name no longer exists on the background or in a
						// block is outdated.
						balloonsToDelete.Add(balloon);
					}
					else if (foundElements.Contains(elementName))
					{
						//there is already an attribute with the same element name
						//the attribute is doubled
						balloonsToDelete.Add(balloon);
					}
					else
					{
						// The first copy found for a name is kept and later ones are deleted.
						// FindFirstCalloutByAttribute also returns the first match, so the kept
						// copy is the one that gets updated.
						foundElements.Add(elementName);
					}
				}
			}

			// Balloons are deleted after the loop so that the collection being enumerated does not
			// change.
			foreach (Balloon wsBalloon in balloonsToDelete)
			{
				wsBalloon.Delete();
			}
		}

		/// <summary>
		/// generate dict<string,bind> based on same key-strings status=="[bind]:PP=TBT_Projektbezeichnung"
		/// </summary>
		/// <param name="valDict"></param>
		/// <param name="valueReader"></param>
		/// <remarks>we could also check the bind content if its true or false - fix in valBindReader.ReadValueByName</remarks>
		/// <returns>array of bindings (true,false)</returns>
		private List<string> ReadValues(Dictionary<string, string> valDict, IValueReader valueReader)
		{
			List<string> processedValues = new List<string>();

			// The dictionary is copied with ToList because writing values into it while
			// enumerating it would throw.
			foreach (KeyValuePair<string, string> item in valDict.ToList())
			{
				string valueByKey = valueReader.ReadValueByName(item.Key);
				valDict[item.Key] = valueByKey;
				processedValues.Add(valueByKey);

				_Logger.Info("New value for BG " + item.Key + "='" + valueByKey + "'");
			}
			return processedValues;
		}

		/// <summary>
		/// Hide draft balloons by assignning special layer for hide balloons
		/// </summary>
		/// <param name="sheet"></param>
		/// <param name="_bgCallouts"></param>
		private void HideBackgroundElements(Sheet sheet, List<Balloon> _bgCallouts, BlockOccurrence blockOcc)
		{
			//Option PageHideBackgroundText
			//move background elements in layer for elements with hide attribute
			var backgroundLayer = new LayerHelper(_BackgroundLayerName);

			if (blockOcc != null)
			{
				foreach (Balloon callout in _bgCallouts)
				{
					// Template callouts inside a block are moved through the occurrence, since
					// they live in the block view and not on the sheet.
					backgroundLayer.MoveToLayer(blockOcc, callout);
				}
			}

			foreach (Balloon callout in _bgCallouts)
			{
				//filter for drafting -> sheet parent
				if (callout.Parent is Sheet)
				{
					backgroundLayer.MoveToLayer(callout);
				}
			}

			// Moving the templates to the background layer always happens; hiding that layer
			// happens only when requested, and only if the background is visible.
			if (!DoHideBackgroundText)
				return;

			_Logger.Debug("Hide existing background Callouts");

			if (sheet.BackgroundVisible)
			{
				backgroundLayer.HideLayer(sheet.Background);
			}
		}

		private void UpdateWorksheetElements(Sheet sheet, List<Balloon> bgCallouts, BlockOccurrence blockOcc, Dictionary<string, string> valueDict, IValueByKeyReplacer valueReplacer)
		{
			//### Heading1(Update and hide/show worksheet texts)"
			if (valueDict == null) return;

			var worksheetLayerObjects = new LayerHelper(_WorksheetLayerName);
			// The worksheet layer is made not locatable so the generated callouts cannot be picked
			// by hand.
			worksheetLayerObjects.LayerLocatable(sheet, false);

			for (int i = 0; i < bgCallouts.Count; i++)
			{
				string balloonText = bgCallouts[i].BalloonText;
				List<string> replaceableKeys = valueReplacer.GetKeysFromText(bgCallouts[i]);

				// Templates without replaceable keys get no worksheet copy, but their names stay
				// in the keep list.
				if (replaceableKeys.Count == 0)
				{
					continue;
				}

				//callout found in worksheet layer (drafting sheet, not in blockoccurrence)
				Balloon wsCallout = FindFirstCalloutByAttribute(sheet, "PBUTBTInfo", bgCallouts[i].get_Name(System.Type.Missing));
				// A missing copy is created here. Creation returns null for wrapped templates, and
				// those are then skipped.
				if (wsCallout == null)
				{
					// create new callout with default height on the sheet based on background callout position
					// setting is destroyed after first update (text is longer)
					wsCallout = CreateNewCallout(sheet, bgCallouts[i], blockOcc);
				}

				if (wsCallout != null)
				{
					//update each text
					string newBalloonText = balloonText;
					foreach (var argItem in replaceableKeys)
					{
						string value = "";
						//no new value provided -> use default
						valueDict.TryGetValue(valueReplacer.KeyToValueSourceKey(argItem, sheet.Name), out value);
						if (value == null)
							value = _DefaultValue;

						newBalloonText = valueReplacer.ReplaceKeyTexts(newBalloonText, argItem, value);
					}
					_Logger.Info(string.Concat("Update value for BG ", bgCallouts[i].get_Name(System.Type.Missing), ": '", balloonText, "'=>'", newBalloonText, "'"));
					// The text is set before style and position, because auto width placement
					// reads the copy's width after the new text is in.
					wsCallout.BalloonText = newBalloonText;

					CopyElementProperties(wsCallout, bgCallouts[i]);
					SetPositionAndSize(wsCallout, blockOcc, bgCallouts[i]);
					// The template name is stored on the copy so later runs can find it again and
					// orphan cleanup can match it.
					SetAttribute(wsCallout, "PBUTBTInfo", _AttributeNameElementName, bgCallouts[i].get_Name(System.Type.Missing));
					worksheetLayerObjects.MoveToLayer(wsCallout);
				}
			}
		}

		private void SetAttribute(Balloon element, string attributeSetName, string attributeName, string attributeValue)
		{
			SEAttributes atrSet = new SEAttributes();
			atrSet.AttributeListName = attributeSetName;
			atrSet.SetAttributeByName(element, attributeName, attributeValue);
		}

		private Balloon FindFirstCalloutByAttribute(Sheet sheet, string attributeSetName, string elementName)
		{
			Balloon foundCallout = null;

			if (sheet == null)
			{
				return null;
			}

			if (string.IsNullOrEmpty(attributeSetName) || string.IsNullOrEmpty(elementName))
				return null;

			if (sheet.Balloons == null)
			{
				return null;
			}

			var wsBalloons = sheet.Balloons as Balloons;
			var atrSet = new SEAttributes();
			atrSet.AttributeListName = attributeSetName;

			foreach (Balloon wsBallon in wsBalloons)
			{
				//test if stored element name is contained in the background element
				if (atrSet.get_AttributesCount(wsBallon) > 0)
				{
					if (atrSet.GetAttributeByName(wsBallon, _AttributeNameElementName).Equals(elementName))
					{
						foundCallout = wsBallon;
						_Logger.Debug(string.Concat("Found existing Callout '", foundCallout.get_Name(System.Type.Missing), "' (Background Element Name: ", elementName, ")"));
						break;
					}
				}
			}
			return foundCallout;
		}

		private Balloon CreateNewCallout(Sheet sheet, Balloon bgCallout, BlockOccurrence blockOcc)
		{
			// Wrapped width templates are not copied, so no copy is made for them.
			if (bgCallout.CalloutTextWidthMode == DimCalloutTextWidthModeConstants.seDimCalloutTextWidthWrapped)
			{
				_Logger.Debug("Callout with fixed wrap test not allowed");
				return null;
			}

			_Logger.Debug("Create new Callout on sheet");

			Balloons balloons = null;
			Balloon newCallout = null;

			try
			{
				double x = 0, y = 0, diff = 0;
				KeyPointType keyPtType = default(KeyPointType);
				int segmentIndex = 0;

				// Key point 0 is the anchor; a block template's point is in block view coordinates
				// here and is transformed later in SetPositionAndSize.
				bgCallout.GetKeyPoint(0, ref x, ref y, ref diff, ref keyPtType, ref segmentIndex);
				_Logger.Debug("origin: " + PointToString(x, y));

				balloons = sheet.Balloons as Balloons;

				//anchor point x, y
				newCallout = balloons.Add(x, y, 0.0);
				// Callout must be nonzero, or DeleteOrphanedElements ignores this copy.
				newCallout.Callout = 1;		//Callout==true
				// This placeholder text is replaced right after by the filled template text.
				newCallout.BalloonText = "ABC";
				//keep other properties (height, fontname ...) will be overwritten in copy
			}
			catch (Exception)
			{
			}

			// Only the collection wrapper is released; the new callout is returned to the caller
			// and still in use.
			ToolBaseFunctions.ReleaseCOM(balloons);

			return newCallout;
		}

		/// <summary>
		/// Coordinates are in meters and are shown in millimetres, for example x = 0.1234 gives
		/// "x=123.4".
		/// </summary>
		private object PointToString(double x, double y)
		{
			//in mm
			return string.Format("x={0:0.0},y={1:0.0}", x * 1000, y * 1000);
		}
		private void CopyElementProperties(Balloon targetCallout, Balloon templateCallout)
		{
			//copy callout style related to bgCallout
			targetCallout.CalloutBorder = templateCallout.CalloutBorder;
			targetCallout.CalloutBorderHorizontalGap = templateCallout.CalloutBorderHorizontalGap;
			targetCallout.CalloutBorderVerticalGap = templateCallout.CalloutBorderVerticalGap;
			targetCallout.CalloutHorizontalAlignment = templateCallout.CalloutHorizontalAlignment;
			targetCallout.CalloutTextAspectRatio = templateCallout.CalloutTextAspectRatio;
			targetCallout.TextScale = templateCallout.TextScale;
			targetCallout.Style.Font = templateCallout.Style.Font;
			targetCallout.Style.FontStyle = templateCallout.Style.FontStyle;
			targetCallout.Style.Height = templateCallout.Style.Height;

			targetCallout.Style.DrivenColor = templateCallout.Style.DrivenColor;
			targetCallout.Style.TextAutoFillBackground = templateCallout.Style.TextAutoFillBackground;
		}

		private void SetPositionAndSize(Balloon targetCallout, BlockOccurrence blockOcc, Balloon templateCallout)
		{
			targetCallout.RotationAngle = templateCallout.RotationAngle;

			double x = 0, y = 0, diff = 0;
			KeyPointType keyPtType = default(KeyPointType);
			int segmentIndex = 0;

			templateCallout.GetKeyPoint(0, ref x, ref y, ref diff, ref keyPtType, ref segmentIndex);
			double newX = x, newY = y;
			if (blockOcc != null)
			{
				// Block view coordinates are converted to sheet coordinates so the copy lands
				// where the occurrence shows the template.
				blockOcc.BlockViewToOccurrence(x, y, ref newX, ref newY);
			}

			_Logger.Debug("sheet: " + PointToString(newX, newY));
			double delta_origin_text_x;
			// Auto width copies are anchored at the template origin and sized by their own text.
			if (templateCallout.CalloutTextWidthMode == DimCalloutTextWidthModeConstants.seDimCalloutTextWidthAuto)
			{
				targetCallout.CalloutTextWidthMode = templateCallout.CalloutTextWidthMode;
				delta_origin_text_x = (templateCallout.CalloutTextWidth - targetCallout.CalloutTextWidth) / 2;
				//place small callout in the origin
				targetCallout.SetKeyPoint(0, newX, newY, 0);
			}
			if (templateCallout.CalloutTextWidthMode == DimCalloutTextWidthModeConstants.seDimCalloutTextWidthFixed)
			{
				//Callout have ben rotated in worksheet -> transform to global sheet coords
				targetCallout.CalloutTextWidth = templateCallout.CalloutTextWidth;
				targetCallout.CalloutTextWidthMode = templateCallout.CalloutTextWidthMode;
				// RotationAngle goes to Math.Cos and Math.Sin, so it is taken in radians; the
				// offset moves the anchor along the rotated text direction.
				delta_origin_text_x = Math.Cos(templateCallout.RotationAngle) * (templateCallout.CalloutTextWidth - targetCallout.CalloutTextWidth) / 2;
				double delta_origin_text_y = Math.Sin(templateCallout.RotationAngle) * (templateCallout.CalloutTextWidth - targetCallout.CalloutTextWidth) / 2;
				// A fixed width copy is only placed when the template has a second key point,
				// which is transformed the same way as the first.
				if (templateCallout.KeyPointCount > 1)
				{
					double x2 = 0, y2 = 0;
					templateCallout.GetKeyPoint(1, ref x2, ref y2, ref diff, ref keyPtType, ref segmentIndex);
					double newX2 = x2, newY2 = y2;
					if (blockOcc != null)
					{
						blockOcc.BlockViewToOccurrence(x2, y2, ref newX2, ref newY2);
					}

					targetCallout.SetKeyPoint(0, newX - delta_origin_text_x, newY - delta_origin_text_y, 0);
					targetCallout.SetKeyPoint(1, newX2, newY2, 0);
				}
			}
		}
	}
}
