/*
 * Chooses the draft template path once at construction: the configured template in ENTERPRISE
 * Teamcenter mode, otherwise an empty path.
 */
using VALRETIA.Teamcenter;
using VALRETIA.SolidEdge;
using VALRETIA.SolidEdge.Teamcenter;

namespace VALRETIA.SETool.DraftBackground.Model.Updater
{
    class TemplateFinder
    {
        /// <summary>
        /// The private parameterless constructor means callers must supply options and a connection
        /// mode.
        /// </summary>
        private TemplateFinder()
        { }

        public TemplateFinder(ToolGlobalOptions opts, SE_Teamcenter.ETCMode tcConnection)
        {
            switch (tcConnection)
            {
                case SE_Teamcenter.ETCMode.ENTERPRISE:
                    TemplateFilePath = opts.DraftTemplate;
                    break;
                default:
                    // Every other mode gets an empty string, not null.
                    TemplateFilePath = "";
                    break;
            }
        }

        public string TemplateFilePath { get; private set; }

    }
}
