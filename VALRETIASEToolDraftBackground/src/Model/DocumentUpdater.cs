using VALRETIA.Framework.Text;
using VALRETIA.SETool.DraftBackground.View;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using log4net;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SETool.DraftBackground.Model
{
    /// <summary>
    /// Update draft sheet with some data from a template file
    /// </summary>
    class DocumentUpdater
    {
        #region properties

        public SolidEdgeDocument CurrentDocument { get; private set; }

        public ITemplateLoader TemplateLoader { get; private set; }

        /// <summary>
        /// Count of Updater steps
        /// </summary>
        public int UpdaterCount { get { return _TemplateUpdaters.Count; } }

        #endregion

        #region memebers

        public string ErrorMessage = "";

        private readonly ILog _logger;

        private readonly NLS _NLS;

        /// <summary>
        /// Template file name
        /// </summary>
        private string templateFileName;

        /// <summary>
        /// list of template updaters will be workd off
        /// </summary>
        private readonly List<ITemplateUpdater> _TemplateUpdaters;

        #endregion

        #region events

        /// <summary>
        /// event will be fired on status changed
        /// </summary>
        public event StatusUpdateHandler OnUpdateStatus;

        /// <summary>
        /// Progress reports the name of the running updater, its zero based index and the total
        /// count.
        /// </summary>
        public delegate void StatusUpdateHandler(object sender, ProgressEventArgs e);

        #endregion


        #region constructor

        private DocumentUpdater()
        {
            _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
            _TemplateUpdaters = new List<ITemplateUpdater>();
        }

        /// <summary>
        /// Update Solid Edge Document
        /// </summary>
        /// <param name="seDocument">Solid Edge document to work on</param>
        /// <param name="toolNls">Named language string to get nls messages</param>
        public DocumentUpdater(SolidEdgeDocument seDocument, NLS toolNls)
            : this()
        {
            CurrentDocument = seDocument;
            _NLS = toolNls;
        }

        #endregion

        #region Update methods

        /// <summary>
        /// Add a template
        /// </summary>
        /// <param name="templateLoader">Template loader</param>
        /// <returns>work myself</returns>
        public DocumentUpdater WithTemplate(ITemplateLoader templateLoader)
        {
            TemplateLoader = templateLoader;
            // The name is copied at this point, so for the Teamcenter loader FindTemplate must run
            // first or the name is empty.
            templateFileName = templateLoader.TemplateFileName;

            return this;
        }

        /// <summary>
        /// Add an update strategy
        /// </summary>
        /// <param name="templateUpdater"></param>
        /// <returns>work myself</returns>
        public DocumentUpdater AddUpdater(ITemplateUpdater templateUpdater)
        {
            if (templateUpdater == null)
                return this;

            _logger.Debug(String.Format("Add {0}", templateUpdater.GetType()));

            _TemplateUpdaters.Add(templateUpdater);

            return this;
        }

        /// <summary>
        /// Get a typed updater by type
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <returns></returns>
        public T GetUpdater<T>()
        {
            // Matches the exact runtime type only; a derived updater is not found and the default
            // of T comes back.
            var retval = default(T);

            foreach (var templateUpdater in _TemplateUpdaters)
            {
                if (templateUpdater.GetType() == typeof(T))
                {
                    retval = (T)(object) templateUpdater;
                    break;
                }
            }
            return retval;
        }

        public enum EUpdateResult { Success, NoUpdate, NoDocument, NoTemplate, UpdateFailed }
        
        /// <summary>
        /// Only calculate information about text replacements and layout changes on the current document
        /// </summary>
        /// <returns>error condition or success</returns>
        public EUpdateResult GetUpdateInformation()
        {
            EUpdateResult retcode = EUpdateResult.Success;

            if (CurrentDocument == null)
                return EUpdateResult.NoDocument;

            // Only null is rejected here; an empty name goes on to the open attempt, which then
            // fails.
            if (templateFileName == null)
                return EUpdateResult.NoTemplate;

            SolidEdgeDocument templateDocument = null;

            // The template is opened in the running Solid Edge instance without showing it and is
            // closed again below.
            templateDocument = OpenDocumentInvisble(templateFileName, CurrentDocument.Application);
            ErrorMessage = (templateDocument == null) ? _NLS.NLTranslate("MessageText", "TemplateNotFound", templateFileName) : "";
            if (templateDocument == null)
                return EUpdateResult.NoTemplate;

            foreach (var tmpup in _TemplateUpdaters)
            {
                retcode = tmpup.CalculateReplaceInfos(CurrentDocument, templateDocument);

                // Relies on enum order: any result after NoUpdate is an error and stops the rest
                // of the updaters; Success and NoUpdate let the loop go on.
                if (retcode > EUpdateResult.NoUpdate)
                    break;
            }

            try
            {
                // A failing close turns the whole result into UpdateFailed, even after successful
                // calculations.
                templateDocument.Close(false);
            }
            catch (Exception)
            {
                return EUpdateResult.UpdateFailed;
            }

            return retcode;

        }

        /// <summary>
        /// Update the current document with details from a template
        /// </summary>
        /// <returns></returns>
        public EUpdateResult UpdateFromTemplate()
        {
            EUpdateResult retcode = EUpdateResult.Success;

            if (CurrentDocument == null)
                return EUpdateResult.NoDocument;

            if (templateFileName == null)
                return EUpdateResult.NoTemplate;

            // Every updater runs even after a failure, and the first error is kept as the
            // result.
            for (int index = 0; index < _TemplateUpdaters.Count; index++)
            {
                var updater = _TemplateUpdaters[index];

                // Status is raised before each step, so the last report shows index Count - 1,
                // never Count.
                UpdateStatus(updater.GetType().Name, index, _TemplateUpdaters.Count);

                var result = updater.UpdateDocumentFromTemplate(CurrentDocument, templateFileName);
                if (retcode <= EUpdateResult.NoUpdate)
                    retcode = result;
            }

            return retcode;
        }

        /// <summary>
        /// Open the template in Solid Edge unvisible
        /// </summary>
        /// <param name="fileName">file name of templat to open</param>
        /// <param name="seAppl">Solid Edge application instance</param>
        /// <returns>document of Solid Edge or null</returns>
		private SolidEdgeDocument OpenDocumentInvisble(string fileName, SolidEdgeFramework_VALRETIA.Application seAppl)
        {
            if (fileName == null)
                return null;

            SolidEdgeDocument templateDocument = null;
            try
            {
                // Any exception from the open call is logged and turns into null, which callers
                // treat as a missing template.
                templateDocument = seAppl.Documents.Open(fileName, 8) as SolidEdgeDocument;
                _logger.Info("Use template '" + fileName + "'");
            }
            catch
            {
                _logger.Error("Cannot open Template file");
                return null;
            }

            return templateDocument;
        }

        private void UpdateStatus(string status, int index, int maximum)
        {
            // With no subscribers the progress report is skipped.
            if (OnUpdateStatus != null)
            {
                ProgressEventArgs e = new ProgressEventArgs(status, index, maximum);
                OnUpdateStatus(this, e);
            }
        }

        #endregion


    }
}
