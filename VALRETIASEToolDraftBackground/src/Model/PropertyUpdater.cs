/*
 * Works out which custom properties a document lacks, compared with a template's "Custom" property
 * set plus a configured list of required names, and then adds the lacking ones to the document
 * with a configured default value. CalculateReplaceInfos fills NewNamesInTemplate and ReplaceList,
 * and it must run before UpdateDocumentFromTemplate, which only writes the names queued in
 * NewNamesInTemplate.
 */
using System.Collections.Generic;
using MethodBase = global::System.Reflection.MethodBase;
using LogManager = global::log4net.LogManager;
using global::VALRETIA.SolidEdge.Basic;
using PropertySets = global::SolidEdgeFramework_VALRETIA.PropertySets;
using Prop = global::SolidEdgeFramework_VALRETIA.Property;
using base_helper = VALRETIA.ToolsBase.ToolBaseFunctions;
using SE_Doc = SolidEdgeFramework_VALRETIA.SolidEdgeDocument;
using EUpdateResult = VALRETIA.SETool.DraftBackground.Model.DocumentUpdater.EUpdateResult;

namespace VALRETIA.SETool.DraftBackground.Model
{
	class PropertyUpdater : ITemplateUpdater
	{
		readonly log4net.ILog _Logger;
		readonly bool _IsEnabled;
		readonly bool _ReadNamesFromTemplate;
		/// <summary>
		/// Rebuilt on each enabled call of CalculateReplaceInfos, so the required-name pass can
		/// skip names the template already supplied.
		/// </summary>
		List<string> _TemplatePropNames;
		readonly List<string> _RequiredPropNames;
		readonly string _DefaultValue;

		/// <summary>
		/// Hidden so that an instance always gets its options and logger through the public
		/// constructor.
		/// </summary>
		private PropertyUpdater () { }
		public PropertyUpdater( bool enabled, ToolGlobalOptions opts )
		{
			_Logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
			_IsEnabled = enabled;
			_ReadNamesFromTemplate = true;
			_RequiredPropNames = opts.CustomProperties;
			_DefaultValue = opts.CustomPropertyDefaultValue;
			ReplaceList = new List<View.IReplaceInfo>();
			NewNamesInTemplate = new List<View.IReplaceInfo>();
		}
		public List<VALRETIA.SETool.DraftBackground.View.IReplaceInfo> ReplaceList { get; private set; }
		public List<VALRETIA.SETool.DraftBackground.View.IReplaceInfo> NewNamesInTemplate { get; private set; }
		/// <summary>
		/// Returns Success only when at least one name is missing from seDocument, and NoUpdate
		/// otherwise. When the updater is disabled it returns NoUpdate after only clearing
		/// NewNamesInTemplate.
		/// </summary>
		public EUpdateResult CalculateReplaceInfos( SE_Doc seDocument, SE_Doc templateDocument )
		{
			// Only NewNamesInTemplate is reset here, so ReplaceList keeps the entries from earlier
			// calls on this instance.
			NewNamesInTemplate.Clear();
			EUpdateResult result = EUpdateResult.NoUpdate;
			if ( !_IsEnabled )
			{
				_Logger.Info("Update Disabled");
				return result;
			}
			_Logger.Info("Get property information");
			_TemplatePropNames = new List<string>();
			if ( _ReadNamesFromTemplate )
			{
				PropertySets templateProperties = templateDocument.Properties as PropertySets;
				SolidEdgeFramework_VALRETIA.Properties properties = templateProperties.Item( "Custom" );
				foreach ( Prop p in properties )
				{
					// The name is copied out before the COM object is released, and p is not
					// touched after that.
					string propName = p.Name;
					base_helper.ReleaseCOM( p );
					_TemplatePropNames.Add( propName );
					// A name the document already has is only recorded in ReplaceList. A name the
					// document lacks is queued in NewNamesInTemplate and makes the result Success.
					if ( SEProperties.TestDocCustomPropertyExists( seDocument, propName ) )
					{
						ReplaceList.Add( new View.PropertyUpdateInfo(propName, "", _DefaultValue) );		
					}
					else
					{
						NewNamesInTemplate.Add( new View.PropertyUpdateInfo( "", propName, _DefaultValue ) );
						result = EUpdateResult.Success;
					}
				}
				base_helper.ReleaseCOM( properties );
				base_helper.ReleaseCOM( templateProperties );
			}
			// A required name that also appears in the template is skipped, because the loop above
			// already handled it. A name listed twice in the required list is handled twice, since
			// only template names are checked.
			foreach ( string propName in _RequiredPropNames )
			{
				if ( !_TemplatePropNames.Contains( propName ) )
				{
					if ( SEProperties.TestDocCustomPropertyExists( seDocument, propName ) )
					{
						ReplaceList.Add( new View.PropertyUpdateInfo(propName, "", _DefaultValue) );		
					}
					else
					{
						// Unlike in the template pass, a missing required name is also added to
						// ReplaceList.
						NewNamesInTemplate.Add( new View.PropertyUpdateInfo( "", propName, _DefaultValue ) );
						result = EUpdateResult.Success;
						ReplaceList.Add( new View.PropertyUpdateInfo( "", propName, _DefaultValue ) );
					}
				}
			}

			return result;
		}

		/// <summary>
		/// Always returns Success, even when nothing is queued.
		/// </summary>
		public EUpdateResult UpdateDocumentFromTemplate( SE_Doc seDocument, string templateFileName )
		{
			EUpdateResult result = EUpdateResult.Success;

			// The cast expects PropertyUpdateInfo entries, which is the only type
			// CalculateReplaceInfos adds. Without a prior call the list is empty and nothing is
			// written.
			foreach ( View.PropertyUpdateInfo replaceInfo in NewNamesInTemplate )
			{
				SEProperties.SetDocCustomProperty( seDocument, replaceInfo.ReplaceName, _DefaultValue );
			}

			return result;
		}

		public void UpdateReplaces( List<View.IReplaceInfo> ReplaceList )
		{

		}
	}

}
