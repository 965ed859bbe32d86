/*
 * Runs a set of IUpdatebleSheetTexts updaters over every sheet of a draft document's working
 * section, either to update texts or to add up their template counts. Updaters are added with
 * AddTextUpdater before WithDocument is called, because WithDocument passes the document only to
 * the updaters added so far.
 */
using System.Collections.Generic;
using System.Reflection;
using log4net;
using SolidEdgeDraft_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
	class SheetTextUpdater 
	{
		readonly ILog _logger;
		readonly List<IUpdatebleSheetTexts> _SheetTextUpdaters;

		public SectionSheets WorkSheets { get; private set; }

		/// <summary>
		/// Recounts on every read.
		/// </summary>
		public int TextTemplateCount { get { return NumberOfBackgroundTextTemplates(); } }
		
		public SheetTextUpdater()
		{
            _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
			_SheetTextUpdaters = new List<IUpdatebleSheetTexts>();			
		}

		public SheetTextUpdater AddTextUpdater ( IUpdatebleSheetTexts textUpdater )
		{
			if ( textUpdater == null ) return this;
			_SheetTextUpdaters.Add( textUpdater );
			return this;
		}
		public SheetTextUpdater WithDocument ( object seDocument )
		{
			// WorkSheets is cleared first, so an object that is not a DraftDocument leaves both
			// run methods logging a warning and doing nothing.
			WorkSheets = null;
			DraftDocument docReference = seDocument as DraftDocument;
			if ( docReference == null ) return this;

			Section section = docReference.Sections.WorkingSection;
			WorkSheets = section.Sheets;
			foreach ( IUpdatebleSheetTexts textUpdater in _SheetTextUpdaters )
			{
				if ( textUpdater != null )
					textUpdater.ChangeDocument( docReference );
			}
			return this;
		}

		public void UpdateSheetTexts()
		{
			if ( WorkSheets == null )
			{
				_logger.Warn( "No Worksheets?" );
				return;
			}
			// Each sheet is handed to every updater in turn, in the order the updaters were added.
			foreach ( Sheet sheet in WorkSheets )
			{
				foreach ( IUpdatebleSheetTexts textUpdater in _SheetTextUpdaters )
				{
					textUpdater.UpdateSheetTexts( sheet );
				}
			}
		}
		public int NumberOfBackgroundTextTemplates()
		{
			int textTemplateCount = 0;
			if ( WorkSheets == null )
			{
				_logger.Warn( "No Worksheets?" );
				return textTemplateCount;
			}
			foreach ( Sheet sheet in WorkSheets )
			{
				foreach ( IUpdatebleSheetTexts textUpdater in _SheetTextUpdaters )
				{
					textTemplateCount += textUpdater.BackgroundTemplateTextsCount( sheet );
				}
			}
			return textTemplateCount;
		}

	}
}
