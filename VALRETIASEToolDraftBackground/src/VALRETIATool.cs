/*
 * Connects a draft background tool to Solid Edge and exposes its commands to the host through the
 * IPBUTool interface. Initialize stores the application, add-in wrapper, NLS, options, commands
 * and text updater in static fields that the internal static properties share with the rest of the
 * tool. Initialization must come first, because the per-command query methods index the command
 * list without a null check. When text-box or callout processing is enabled, application events
 * trigger the SheetTextUpdater on save, print, active-document change and certain commands.
 * MyProgramOptions loads private and global preferences and writes older global files, once
 * upgraded, to a per-user copy. ToolGlobalOptions is the XML-serialized global preference set
 * shown in a property grid.
 */
using log4net;
using VALRETIA.AddIn;
using VALRETIA.ToolsBase;
using VALRETIA.Framework.Config;
using VALRETIA.Framework.IO;
using VALRETIA.Framework.Text;
using VALRETIA.SolidEdge.Model.SESheets1;
using VALRETIA.SolidEdge.Teamcenter;
using VALRETIA.SETool.DraftBackground.Model;
using VALRETIATool.VALRETIAToolInterfaces2;
using SolidEdgeConstants_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Reflection;
using System.Resources;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace VALRETIA.SETool.DraftBackground
{
    /// <summary>
    /// Replace sheet background with background defined in design master.
    /// </summary>
    public partial class VALRETIATool : IPBUTool
    {
        #region Members

        public const int VALRETIA_TOOL_INTERFACE = 2;

        /// <summary>
        /// Relative sub path handed to MyProgramOptions as the private preferences location.
        /// </summary>
        private readonly string _PrivateConfigSubPath = @"TeldaVio\SE_Tools";

        private ILog _Logger;

        /// <summary>
        /// Holds the value Initialize returns. It becomes true only when commands are unlocked and
        /// the language loaded without error, and SetHelpFile checks it before forwarding the help
        /// file to the commands.
        /// </summary>
        private bool _IsInitialized;
        /// <summary>
        /// Gates StartCommand and GetUpdatedUICommand. It is cleared by a failed Solid Edge version
        /// check, by missing global preferences, or by a Teamcenter state below OnLine found during
        /// Initialize.
        /// </summary>
        private bool _CommandsUnlocked;
        /// <summary>
        /// These fields are static so other classes reach them through the internal static
        /// properties. Each Initialize call overwrites them, and TerminateTool clears the
        /// application and the commands.
        /// </summary>
        private static SolidEdgeFramework_VALRETIA.Application _SEApplication;
        private static SolidEdgeAddin _SolidAddin;
        private static int _SolidEdgeVersion;
        private static int _SolidEdgeMPack;

        private static ToolCommands _ToolCommands;
        private static NLS _Nls;
        private static MyProgramOptions _ToolOptions;

        private string _HelpFile = "";
        private string _culture;
        /// <summary>
        /// Assigned only when an application exists and text-box or callout processing is enabled;
        /// TerminateTool releases it.
        /// </summary>
        private SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event _EdgeAppEvents;
        private static SheetTextUpdater _SheetTextUpdater;
        
        /// <summary>
        /// Refreshed in Initialize, StartCommand and on active-document change, in each case only
        /// while _TCModeOffline is false.
        /// </summary>
        private SE_Teamcenter.ETCMode _TCConnection;
        private bool _TCModeOffline;

        #endregion

        #region Properties

        internal static SolidEdgeFramework_VALRETIA.Application SEApplication { get { return _SEApplication; } }
        internal static int SolidEdgeVersion { get { return _SolidEdgeVersion; } }
        internal static int SolidEdgeMPack { get { return _SolidEdgeMPack; } }
        internal static SolidEdgeAddin ToolAddin { get { return _SolidAddin; } }
        internal static NLS ToolNls { get { return _Nls; } }
        internal static ToolOptions ToolOptions { get { return _ToolOptions; } }
        internal static ToolCommands MyCommands { get { return _ToolCommands; } }
        internal static SheetTextUpdater MySheetTextUpdater { get { return _SheetTextUpdater; } }

        #endregion

        #region -----  Public methods   -----

        /// <summary>
        /// The application is passed on without an add-in and with an empty global path. A null
        /// application, or an object that is not an Application (the "as" cast then yields null),
        /// puts Initialize into standalone mode.
        /// </summary>
        public bool InitializeTool(string Language, ref object SEApplication)
        {
            if (SEApplication == null)
                return Initialize(Language, null, null, "");

            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, "");
        }

        /// <summary>
        /// Same as InitializeTool, but forwards GlobalPath so global preferences are looked up
        /// there.
        /// </summary>
        public bool InitializeToolEx(string Language, ref object SEApplication, string GlobalPath)
        {
            if (SEApplication == null)
                return Initialize(Language, null, null, GlobalPath);

            return Initialize(Language, null, SEApplication as SolidEdgeFramework_VALRETIA.Application, GlobalPath);
        }

        /// <summary>
        /// Takes an add-in object and derives the application from its Application property, so
        /// both the MyAddin wrapper and the version check receive a real host.
        /// </summary>
        public bool InitializeToolEx2(string Language, ref object SEAddin, string GlobalPath)
        {
            SolidEdgeFramework_VALRETIA.Application appl;
            SolidEdgeFramework_VALRETIA.AddIn addin;
            if (SEAddin == null)
                return Initialize(Language, null, null, GlobalPath);

            addin = SEAddin as SolidEdgeFramework_VALRETIA.AddIn;
            appl = addin.Application as SolidEdgeFramework_VALRETIA.Application;

            return Initialize(Language, addin, appl, GlobalPath);
        }

        /// <summary>
        /// Runs in this order: logger, add-in wrapper and version, unlock decision, NLS and
        /// language, options, event registration and commands, Teamcenter state, debug log. The
        /// result is _IsInitialized, not _CommandsUnlocked.
        /// </summary>
        private bool Initialize(string Language, SolidEdgeFramework_VALRETIA.AddIn SEAddin, object SEAppl, string GlobalPath)
        {
            bool hasLanguageError = false;
            int RC = 0;

            _Logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

            _SEApplication = SEAppl as SolidEdgeFramework_VALRETIA.Application;
            // With an add-in, MyAddin wraps it. Otherwise SolidEdgeAddin is built from the
            // application alone, which may be null in standalone mode.
            if (SEAddin != null)
                _SolidAddin = new MyAddin(SEAddin);
            else
                _SolidAddin = new SolidEdgeAddin(_SEApplication);
            // Calls the SolidEdgeAddin overload. Any exception there is swallowed, so the version
            // statics keep their previous values (0 on first load).
            GetAppVersion(_SolidAddin);

            // With neither add-in nor application there is no host to check, so commands start
            // unlocked without a version test.
            if ((SEAddin == null) && (SEAppl == null))
                _CommandsUnlocked = true;
            else
                _CommandsUnlocked = CheckSEVersion(_SEApplication, ToolBase.MY_SE_VERSION, ToolBase.MY_SE_MAX_VERSION);

            //   get nls utility for debug output
            if (_Nls == null)
            {
                _Nls = new NLS();
            }

            // An empty language string falls back to en-US; for example, Language "" gives
            // _culture "en-US".
            if (Language == "")
                _culture = "en-US";
            else
                _culture = Language;

            // SetMyLanguage already falls back to en-US when loading fails. An empty result
            // therefore means even the fallback gave no language, and that blocks _IsInitialized
            // below.
            if (SetMyLanguage(_culture) == "")
                hasLanguageError = true;

            _ToolOptions = new MyProgramOptions(_PrivateConfigSubPath, GlobalPath, "DftBg");
            // Missing global preferences lock all commands. The warning text comes from NLS and
            // includes GlobalPrefsError.
            if (!_ToolOptions.HasGlobalPrefs)
            {
                _CommandsUnlocked = false;
                MessageBox.Show(_Nls.GetNLString("MessageText.ErrorPreferenceFile", ref RC, _ToolOptions.GlobalPrefsError), "DftBg", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            // With a host application, a locked tool stops here and returns false. Without one,
            // execution falls through to the Teamcenter check and logging, and returns
            // _IsInitialized as it was.
            if (!_CommandsUnlocked && (_SEApplication != null))
                return false;

            if (_CommandsUnlocked)
            {
                // _CommandsUnlocked is always true inside this block, so only a language error can
                // make initialization fail here.
                _IsInitialized = (!hasLanguageError && _CommandsUnlocked);

                if ((_IsInitialized) && (_SEApplication != null))
                {
                    // The application events are needed only to refresh sheet texts, so they are
                    // subscribed only when one of the two text features is enabled.
                    if ((_ToolOptions.GlobalConfig.EnableTextBoxProcessing) ||
                        (_ToolOptions.GlobalConfig.EnableCalloutProcessing))
                    {
                        _EdgeAppEvents = _SEApplication.ApplicationEvents as ISEApplicationEvents_Event;
                        RegisterApplEvents();
                    }
                }

                // The help file is reset to empty here. A later SetHelpFile call, or the next
                // StartCommand, pushes the real value to the commands.
                _ToolCommands = new ToolCommands();
                _HelpFile = "";
                _ToolCommands.HelpFile = _HelpFile;

                // The updater is built even without an application; it is then simply not bound to
                // a document.
                _SheetTextUpdater = SetupTextUpdater(_ToolOptions.GlobalConfig, _Nls, _SEApplication);
            }
            
            if (!_TCModeOffline)
            {
                //  Test first for possible open SE documents and set the state accordingly
                //  Any file state changes will be handled by the SE Event Handler
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
                // A state below OnLine locks commands. It does not change the return value,
                // because _IsInitialized was already decided above.
                if (_TCConnection < SE_Teamcenter.ETCMode.OnLine)
                {
                    _CommandsUnlocked = false;
                }
            }

            // Indent 2 indents only these debug lines; it is reset to 0 afterwards.
            VALRETIAIndentConverter.Indent = 2;
            _Logger.Debug(@"Start VALRETIA Tool DftBg");
            _Logger.DebugFormat("global options : {0}", _ToolOptions.GlobalPrefsFilename);
            _Logger.DebugFormat("private options: {0}", _ToolOptions.PrivatePrefsFilename);
            VALRETIAIndentConverter.Indent = 0;

            return _IsInitialized;
        }

        /// <summary>
        /// Saves the user's option changes, then unsubscribes the events before the COM event
        /// object is released. The static add-in wrapper and text updater are kept.
        /// </summary>
        public bool TerminateTool()
        {
            _ToolOptions.SaveMyUserChanges();
            _Nls = null;
            UnregisterApplEvents();

            ToolBaseFunctions.ReleaseCOM(_EdgeAppEvents);
            _SEApplication = null;
            _ToolCommands = null;
            return true;
        }

        /// <summary>
        /// Returning 0 before initialization or after termination makes the host see no commands.
        /// </summary>
        public int GetCommandCount()
        {
            if (_ToolCommands == null)
                return 0;
            else
                return _ToolCommands.CommandDefinitions.Count;
        }

        /// <summary>
        /// There is no range check here. The host must pass indexes below GetCommandCount; the same
        /// holds for the other GetCommand methods.
        /// </summary>
        public string GetCommandText(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandText;
        }

        public string GetCommandDescription(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandToolTip;
        }

        public string GetCommandStatusBar(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandStatusText;
        }

        public string GetCommandGroup(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandGroup;
        }

        public string GetCommandIconFile(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandIcon;
        }

        public int GetCommandStyle(short i)
        {
            return _ToolCommands.CommandDefinitions[i].CommandStyle;
        }

        /// <summary>
        /// Help contexts are one-based: command index 0 maps to context 1.
        /// </summary>
        public int GetHelpContext(short i)
        {
            return i + 1;
        }

        /// <summary>
        /// Every command shares one help file; the index is ignored.
        /// </summary>
        public string GetHelpFile(short i)
        {
            return _HelpFile;
        }

        /// <summary>
        /// The value is always stored but reaches the commands only after initialization.
        /// StartCommand reapplies it before each run.
        /// </summary>
        public void SetHelpFile(string HelpFile)
        {
            _HelpFile = HelpFile;
            if (_IsInitialized)
            {
                _ToolCommands.HelpFile = _HelpFile;
            }
        }

        /// <summary>
        /// The Teamcenter state is refreshed here but not re-evaluated, so _CommandsUnlocked keeps
        /// whatever Initialize decided.
        /// </summary>
        public void StartCommand(short CmdIndex, ref object SEDocument)
        {
            if (!_TCModeOffline)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }

            if (_CommandsUnlocked)
            {
                if (SEDocument == null)
                {
                    // Without a document reference nothing can be processed, so the user is warned
                    // and the command is not started.
                    MessageBox.Show("Keine Referenz auf SE Document", "DftBg", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }

                // Recreates the command list if it was cleared, for example by TerminateTool.
                if (_ToolCommands == null)
                {
                    _ToolCommands = new ToolCommands();
                }

                // An index beyond the command list is ignored silently.
                if (CmdIndex >= _ToolCommands.CommandDefinitions.Count)
                    return;

                _ToolCommands.HelpFile = _HelpFile;
                // Pending post actions from a previous run are cleared so they do not carry over
                // into this command.
                _ToolCommands.ToolPostActionInfo.ClearActions();
                _ToolCommands.StartCommand(CmdIndex, SEApplication, ToolNls, ToolOptions, false);
            }
        }

        /// <summary>
        /// Returns 0 for every command while locked; otherwise the command list decides activation
        /// from the current application state.
        /// </summary>
        public int GetUpdatedUICommand(short i)
        {
            if (_CommandsUnlocked)
            {
                return _ToolCommands.GetActivation(i, _SEApplication);
            }

            return 0;
        }

        /// <summary>
        /// Only the requested category ID is lowercased; Catid is compared as stored. For example,
        /// "{AB}" is looked up as "{ab}". The result is null when no environment matches.
        /// </summary>
        public Collection<int> GetEnvironmentCommands(string EnvCatid)
        {
            Collection<int> EnvActIds = null;
            foreach (EnvCommands enviCommands in _ToolCommands.Environments)
            {
                if (EnvCatid.ToLower() == enviCommands.Catid)
                {
                    EnvActIds = enviCommands.CommandIDs;
                    break;
                }
            }
            return EnvActIds;
        }

        #endregion

        #region -----  Private methods   -----

        private SheetTextUpdater SetupTextUpdater(ToolGlobalOptions globalConfig, NLS toolNls, global::SolidEdgeFramework_VALRETIA.Application seAppl)
        {
            SheetTextUpdater rv = new SheetTextUpdater();
            IValueReader valueProvider = new DictionaryValueReader(new Dictionary<string, string>
                {{"DraftScales", "1:2"},
                 {"_TBT_GenTol_Ring", "TestGenTol"}});
            valueProvider = new CustomPropertyValueReader();
            // The text-box updater is added to the root, and the callout updater is added to the
            // updater that AddTextUpdater returns. Both share the same value reader and global
            // configuration, and both hide background text.
            SheetTextUpdater textBoxUpdater = rv.AddTextUpdater(new SheetTextBoxesUpdater(valueProvider, globalConfig)
            {
                DoHideBackgroundText = true
            });

            textBoxUpdater.AddTextUpdater(new SheetCalloutsUpdater(valueProvider, globalConfig)
            {
                DoHideBackgroundText = true
            });
            // The active document is bound only when at least one document is open, so
            // ActiveDocument is not read on an empty session.
            if (seAppl != null && seAppl.Documents.Count > 0)
            {
                rv.WithDocument(seAppl.ActiveDocument);
            }

            return rv;
        }

        /// <summary>
        /// Reads the main version and maintenance pack from the add-in wrapper. Failures are
        /// ignored and leave the previous values in place.
        /// </summary>
        private void GetAppVersion(SolidEdgeAddin SEAddin)
        {
            try
            {
                _SolidEdgeVersion = SEAddin.SolidEdgeMainVersion;
                _SolidEdgeMPack = SEAddin.SolidEdgeMaintenancePack;
            }
            catch { }
        }

        private void GetAppVersion(SolidEdgeFramework_VALRETIA.Application Application)
        {
            string[] Version;

            _SolidEdgeVersion = -1;
            _SolidEdgeMPack = -1;

            if (Application == null)
                return;

            Version = Application.Version.Split('.');

            if (Version.Length >= 0)
                _SolidEdgeVersion = int.Parse(Version[0]);
            if (Version.Length >= 3)
                _SolidEdgeMPack = int.Parse(Version[2]);
        }

        /// <summary>
        /// Only the part before the first dot is compared; for example, version "219.0.3" gives
        /// 219. A nonzero testVersion requires an exact match. Otherwise maxVersion is an upper
        /// bound, and 0 means no limit. A null application yields false.
        /// </summary>
        private bool CheckSEVersion(SolidEdgeFramework_VALRETIA.Application application, int testVersion, int maxVersion)
        {
            int seVersion = 0;
            string[] Version;
            bool rv = false;

            if (application == null)
                return rv;

            Version = application.Version.Split('.');
            seVersion = int.Parse(Version[0]);
            if (testVersion != 0)
            {
                rv = (seVersion == testVersion);
                if (!rv)
                    _Logger.FatalFormat("Version of Solid Edge must be {0}", testVersion);
            }
            else
                if ((seVersion <= maxVersion) || (maxVersion == 0))
                rv = true;
            else
                _Logger.FatalFormat("Highest supported version of Solid Edge is {0}", maxVersion);
            return rv;
        }

        /// <summary>
        /// Language files are located from the directory of the executing assembly. If setting the
        /// culture leaves LastError non-empty, the language falls back to en-US, and the language
        /// actually in effect is returned.
        /// </summary>
        private string SetMyLanguage(string Culture)
        {
            string assemblyPath;

            assemblyPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetModules()[0].FullyQualifiedName);
            _Nls.LangFilePath = "";

            _Nls.AppName = "DftBg";
            _Nls.LangFilePath = ToolBaseFunctions.GetLanguageSource(assemblyPath);
            _Nls.Language = Culture;
            if (_Nls.LastError != "")
            {
                _Nls.Language = "en-US";
            }
            return _Nls.Language;
        }

        private void ShowLangFileError(int RC, string Tip, ref bool FoundError)
        {
            string errorMessage = "";

            if (RC != 0)
            {
                if (RC == 1) // Key not found
                    errorMessage = "Key: " + Tip + " not found";
                else if (RC == 2) //Substitute error
                    errorMessage = "Substitute error: " + Tip;
                else if (RC == 3) // Value error
                    errorMessage = "Value error: " + Tip;

                MessageBox.Show(errorMessage, "DftBg", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                FoundError = true;
            }
        }

        #endregion

        #region SolidEdge.ApplicationEvents event handlers

        /// <summary>
        /// Sheet texts are refreshed before saving, so the stored file contains the current
        /// property values.
        /// </summary>
        private void EdgeAppEvents_BeforeDocumentSave(object theDocument)
        {
            _Logger.InfoFormat("BeforeDocumentSave {0}", (theDocument as SolidEdgeDocument).Name);
            _SheetTextUpdater.UpdateSheetTexts();
        }

        /// <summary>
        /// Sheet texts are refreshed before printing, so the printout matches the current property
        /// values.
        /// </summary>
        private void EdgeAppEvents_BeforeDocumentPrint(object theDocument, int hDC, ref double ModelToDC, ref int Rect)
        {
            _Logger.InfoFormat("BeforeDocumentPrint {0}", (theDocument as SolidEdgeDocument).Name);
            _SheetTextUpdater.UpdateSheetTexts();
        }

        /// <summary>
        /// A null document leaves the updater bound to the previous document; only the Teamcenter
        /// state is refreshed in that case.
        /// </summary>
        private void EdgeAppEvents_AfterActiveDocumentChange(object theDocument)
        {
            if (theDocument != null)
            {
                _Logger.Info("AfterActiveDocumentChange  " + (theDocument as SolidEdgeDocument).Name);
                _SheetTextUpdater.WithDocument(theDocument);
            }
            if (!_TCModeOffline)
            {
                _TCConnection = SE_Teamcenter.GetTCState(_SEApplication);
            }
        }

        /// <summary>
        /// Only the commands listed below trigger a refresh; every other command ID, including
        /// sheet insertion, leaves the sheet texts unchanged.
        /// </summary>
        private void EdgeAppEvents_AfterCommandRun(int theCommandID)
        {
            if (theCommandID == DetailInsertSheet)
                return;

            switch (theCommandID)
            {
                case DetailDeleteSheet:
                case DetailScaleView:
                case DetailMoveSheetLeft:
                case DetailMoveSheetRight:
                    // The integer is cast to DetailCommandConstants so the log shows the enum name
                    // where one exists.
                    _Logger.Info(string.Format("After Command: {0}", (DetailCommandConstants) theCommandID));
                    _SheetTextUpdater.UpdateSheetTexts();
                    break;
                case DetailDrawingViewUpdate:
                    _Logger.Info("After Command: Update Drawing View");
                    _SheetTextUpdater.UpdateSheetTexts();
                    break;
            }
        }

        /// <summary>
        /// Command IDs compared with the ID reported by AfterCommandRun.
        /// </summary>
        private const int DetailInsertSheet = 45000;
        private const int DetailDeleteSheet = 10002;
        private const int DetailScaleView = 10180;
        private const int DetailMoveSheetLeft = 40001;
        private const int DetailMoveSheetRight = 57083;
        private const int DetailDrawingViewUpdate = 10260;

        #endregion
    }

    #region -----  MyProgramOptions   -----
    /// <summary>
    /// Extends ToolOptions with a private and a global preference set. InitMyProfiles runs right
    /// after the base constructor and relies on the _Options object the base provides.
    /// </summary>
    class MyProgramOptions : ToolOptions
    {
        private ILog _logger;

        ToolPrivateOptions _PrivateOptions;
        /// <summary>
        /// Holds a single ToolGlobalOptions entry. It stays null when no options file name is set.
        /// </summary>
        List<VersionableOptions> _GlobalOptions;

        public MyProgramOptions(string privateSubPath, string GPath, string ToolName)
            : base(privateSubPath, GPath, ToolName)
        {
            ErrorMessage = "";
            _logger = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType); ;
            InitMyProfiles();
        }

        internal ToolPrivateOptions PrivateConfig
        {
            get
            {
                return _PrivateOptions;
            }
            // Unregisters the previous private options from _Options before registering the new
            // object, so only one private set stays registered.
            set
            {
                ToolPrivateOptions oldObj = _PrivateOptions;
                _PrivateOptions = value;
                if ((_Options != null) && (_PrivateOptions != null))
                {
                    _Options.RemovePrivateOption(oldObj);
                }
                _Options.AddPrivateOption(_PrivateOptions);
            }
        }

        /// <summary>
        /// Returns the first global entry, or null when no global file was configured.
        /// </summary>
        internal ToolGlobalOptions GlobalConfig 
        {
            get 
            {
                if (_GlobalOptions != null && _GlobalOptions.Count > 0)
                {
                    return _GlobalOptions[0] as ToolGlobalOptions;
                }

                return null;
            }
        }

        /// <summary>
        /// The last message shown by WrongOptionMessage; it stays empty when no version problem
        /// occurred.
        /// </summary>
        internal string ErrorMessage { get; private set; }

        private List<VersionableOptions> CreateGlobalOptions()
        {
            List<VersionableOptions> rv = new List<VersionableOptions>();

            rv.Add(new ToolGlobalOptions());
            return rv;
        }

        /// <summary>
        /// Private options are registered and loaded first. Global options are loaded only when a
        /// file name exists, and _GlobalPrefError records whether InitializeGlobal failed.
        /// </summary>
        private void InitMyProfiles()
        {
            _PrivateOptions = new ToolPrivateOptions();
            _Options.AddPrivateOption(_PrivateOptions);

            _Options.InitializePrivate();

            if (OptionsFilename != "")
            {
                _GlobalOptions = CreateGlobalOptions();
                AddGlobalOptions(_Options, _GlobalOptions);
                _GlobalPrefError = !_Options.InitializeGlobal(false);

                #region -----  Upgrade global preferences   -----

                // Example: tool version 2 and file version 1 leads to an upgrade written to the
                // user folder. Tool version 1 and file version 2 reports a file that is too new.
                // Equal versions do nothing.
                if (!_GlobalPrefError && HasGlobalPrefs)
                {
                    string autoUpgradePath = GetUpgradeFileName(_Options.GlobalFileName);
                    if (_GlobalOptions[0].ToolPrefsVersion > _GlobalOptions[0].FilePrefsVersion && autoUpgradePath != "")
                    {
                        // The global entries are removed from _Options here and are not added back
                        // within this method.
                        RemoveGlobalOptions(_Options, _GlobalOptions);
                        bool upgradeSuccessful = true;
                        foreach (VersionableOptions globOptions in _GlobalOptions)
                        {
                            VersionableOptions upgradeOptions = globOptions;
                            // Because && short-circuits, no further entries are upgraded after the
                            // first failure.
                            upgradeSuccessful = upgradeSuccessful && UpgradeGlobalPrefs(_Options, ref upgradeOptions);
                        }
                        // The user is told about the upgraded copy only when every upgrade
                        // succeeded and the new file was saved.
                        if (upgradeSuccessful && SaveToNewOptionsFile(autoUpgradePath, _Options, _GlobalOptions))
                        {
                            WrongOptionMessage(VALRETIATool.ToolNls.NLTranslate("MessageText", "OldPreferenceVersion", autoUpgradePath, 
                                Path.GetDirectoryName(_Options.GlobalFileName)));
                        }
                    }
                    else if (_GlobalOptions[0].ToolPrefsVersion < _GlobalOptions[0].FilePrefsVersion)
                    {
                        WrongOptionMessage(VALRETIATool.ToolNls.NLTranslate("MessageText", "ErrorPreferenceVersion", GlobalConfigFullFilename));
                        // A file newer than the tool is dropped, so its settings are not used by
                        // this version.
                        RemoveGlobalOptions(_Options, _GlobalOptions);
                    }

                }
                #endregion
            }
        }

        private void WrongOptionMessage(string message)
        {
            // Newlines are replaced for the log so the entry stays on one line, while the dialog
            // keeps the original formatting.
            _logger.Error(message.Replace(System.Environment.NewLine, " "));
            ErrorMessage = message;
            MessageBox.Show(message, "Draft Background Updater",
                MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// A null target is ignored; otherwise each entry is registered as a global option.
        /// </summary>
        private void AddGlobalOptions(ProgramOptions addTo, List<VersionableOptions> optList)
        {
            if (addTo != null)
            {
                foreach (VersionableOptions globOptions in optList)
                {
                    addTo.AddGlobalOption(globOptions);
                }
            }
        }

        private void RemoveGlobalOptions(ProgramOptions removeFrom, List<VersionableOptions> optList)
        {
            if (removeFrom != null)
            {
                foreach (VersionableOptions globOptions in optList)
                {
                    removeFrom.RemoveGlobalOption(globOptions);
                }
            }
        }

        /// <summary>
        /// Upgrades from the version stored in the file. Any exception is swallowed and reported as
        /// false.
        /// </summary>
        private bool UpgradeGlobalPrefs( ProgramOptions toolOptions, ref VersionableOptions currentOptions)
        {
            //  Here we upgrade the tool preference file to the new version
            bool rv = false;

            try
            {
                currentOptions.Upgrade(currentOptions.FilePrefsVersion, toolOptions);
                rv = true;
            }
            catch (Exception)
            {
            }

            return rv;
        }

        /// <summary>
        /// Builds the upgrade folder from UserPreferencesPath and PrivateUpgradePath and creates it
        /// if it is missing. If creation fails, the user sees the error and "" is returned, which
        /// skips the upgrade.
        /// </summary>
        private string GetUpgradeFileName(string optionsFilename)
        {
            string rv = "";
            string aktPath = Path.Combine(UserPreferencesPath, PrivateUpgradePath);

            if (!Directory.Exists(aktPath))
            {
                try
                {
                    Directory.CreateDirectory(aktPath);
                    rv = aktPath;
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Draft Background Updater",
                        System.Windows.Forms.MessageBoxButtons.OK,
                        System.Windows.Forms.MessageBoxIcon.Exclamation);
                }
            }
            else
            {
                rv = aktPath;
            }
            if (rv != "")
            {
                // Only the file name of the global file is kept; for example, Prefs.xml becomes
                // Prefs.xml inside the upgrade folder.
                rv = Path.Combine(rv, Path.GetFileName(optionsFilename));
            }
            return rv;
        }
    }
    #endregion

    #region -----  ToolGlobalOptions   -----

    /// <summary>
    /// Global preferences grouped by category for a property grid and serialized with root element
    /// ToolProperties. The DefaultValue attributes of properties set in the constructor match the
    /// assigned values, and XmlSerializer omits members equal to their DefaultValue.
    /// </summary>
    [CategoryAttribute("VALRETIAToolGlobalPreferences")]
    [DisplayName("Preferences for Draft Background Updater")]
    [XmlRoot("ToolProperties")]
    public class ToolGlobalOptions : VersionableOptions, IToolOptions<ToolGlobalOptions>
    {
        /// <summary>
        /// The field is static and set by any construction, so every instance reports the same
        /// IsGlobal value.
        /// </summary>
        private static bool _IsGlobal;
        private const string CAT_TEMPLATE = "Templates";
        private const string CAT_PROPS = "Properties";
        private const string CAT_TEXTBOX = "Sheet_TextBoxes";
        private const string CAT_CALLOUT = "Sheet_Callouts";

        /// <summary>
        /// The lists are created here so they are never null before deserialization or editing.
        /// </summary>
        public ToolGlobalOptions()
        {
            _IsGlobal = true;
            PreferenceVersion = 0;

            DraftTemplate = @"C:\Draft.dft";
            AddNewBackgroundSheets = true;
            EnableEditOfUnassignedSheets = false;
            TCDraftTemplateFileKey = "000000;A;iso metric draft.dft";

            CustomProperties = new List<string>();
            CustomPropertyDefaultValue = "-";

            EnableTextBoxProcessing = false;
            TextBoxSearchGroups = new List<string>();
            TextBoxBackgroundSheetLayerName = "VALRETIA_Hide";
            TextBoxWorkSheetLayerName = "_SheetText";
            TextBoxErrorText = "[???]";

            EnableCalloutProcessing = true;
            CalloutBackgroundSheetLayerName = "VALRETIA_Hide";
            CalloutWorkSheetLayerName = "_SheetText";
            CalloutErrorText = "[???]";
        }

        #region -----  Templates   -----

        [Category(CAT_TEMPLATE)]
        [Description("Draft template file name (unmanged).")]
        [EditorAttribute(typeof(DraftFileNameEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public string DraftTemplate { get; set; }

        [Category(CAT_TEMPLATE)]
        [Description("Teamcenter Draft template key, usage: [ItemID];[RevisionID];[FileName} (RevisionId is optional)")]
        public string TCDraftTemplateFileKey { get; set; }

        [Category(CAT_TEMPLATE)]
        [Description("Add new background sheets.")]
        [DefaultValue(true)]
        public bool AddNewBackgroundSheets { get; set; }

        [Category(CAT_TEMPLATE)]
        [Description("Let the user select a template sheet, if no replacement is found.")]
        [DefaultValue(false)]
        public bool EnableEditOfUnassignedSheets { get; set; }

        [Category(CAT_TEMPLATE)]
        [Description("Compare mode of sheets:\n" +
            " FullCompare: Compare name and size.\n" +
            " IgnoreSheetName: Compare size only ignoring sheet name.\n" +
            " IgnoreSize: Compare name only ignoring sheet size.\r\n")]
        [DefaultValue(SESheetModel.ECompareMode.FullCompare)]
        public SESheetModel.ECompareMode SheetCompareMode 
        { 
            get 
            {
                return _SheetCompareMode;
            }
            set 
            {
                _SheetCompareMode = value;
            }
        }
        private SESheetModel.ECompareMode _SheetCompareMode;

        #endregion -----  Templates

        #region -----  Custom properties   -----

        [Category(CAT_PROPS)]
        [Description("Names of default Custom file properties.")]
        [Editor(typeof(StringCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public List<string> CustomProperties { get; set; }

        [Category(CAT_PROPS)]
        [Description("Default value of default Custom file property.")]
        [DefaultValue("-")]
        public string CustomPropertyDefaultValue { get; set; }
        #endregion

        #region -----  Text Boxes   -----
        [Category(CAT_TEXTBOX)]
        [Description("Enable TextBox processing.")]
        [DefaultValue(false)]
        public bool EnableTextBoxProcessing { get; set; }

        [Category(CAT_TEXTBOX)]
        [Description("List of group names to search TextBox element on background sheet to be used as template for " +
            "TextBox element on work sheet. This is only used, if TextBoxSearchStartText is empty.")]
        [Editor(typeof(StringCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public List<string> TextBoxSearchGroups { get; set; }

        [Category(CAT_TEXTBOX)]
        [Description("Layer name for template TextBox elements.")]
        [DefaultValue("VALRETIA_Hide")]
        public string TextBoxBackgroundSheetLayerName { get; set; }

        [Category(CAT_TEXTBOX)]
        [Description("Layer Name on Worksheet for generated TextBox elements.")]
        [DefaultValue("_SheetText")]
        public string TextBoxWorkSheetLayerName { get; set; }

        [Category(CAT_TEXTBOX)]
        [Description("Display in TextBox, if no source property was found. Default is [???].")]
        [DefaultValue("[???]")]
        public string TextBoxErrorText { get; set; }

        #endregion

        #region -----  Callouts   -----
        [Category(CAT_CALLOUT)]
        [Description("Enable Callout processing.")]
        [DefaultValue(true)]
        public bool EnableCalloutProcessing { get; set; }

        [Category(CAT_CALLOUT)]
        [Description("Layer name for template Callout elements.")]
        [DefaultValue("VALRETIA_Hide")]
        public string CalloutBackgroundSheetLayerName { get; set; }

        [Category(CAT_CALLOUT)]
        [Description("Layer Name on Worksheet for generated Callout elements.")]
        [DefaultValue("_SheetText")]
        public string CalloutWorkSheetLayerName { get; set; }

        [Category(CAT_CALLOUT)]
        [Description("Display in Callout, if no source property was found. Default is [???].")]
        [DefaultValue("[???]")]
        public string CalloutErrorText { get; set; }

        public override void UpgradePropertiesFromPrevious(VersionableOptions prevOptions)
        {
            FilePrefsVersion = 0;
        }

        #endregion

        #region -----  static and tool interface functions  -----
        /// <summary>
        /// Hidden from the property grid.
        /// </summary>
        [Browsable(false)]
        public bool IsGlobal
        {
            get { return _IsGlobal; }
        }

        internal static bool IsGlobalOptions
        {
            get
            {
                return _IsGlobal;
            }
        }

        public string ToXML()
        {
            return ToXmlString();
        }

        public ToolGlobalOptions FromXML(string SerialString)
        {
            return FromXmlString(SerialString);
        }

        /// <summary>
        /// MemberwiseClone copies references, so the copy shares the CustomProperties and
        /// TextBoxSearchGroups lists with the original.
        /// </summary>
        public ToolGlobalOptions ShallowCopy()
        {
            return MemberwiseClone() as ToolGlobalOptions;
        }

        /// <summary>
        /// StringWriter keeps its buffer after Close, so ToString still returns the XML. On failure
        /// the error is shown and null is returned.
        /// </summary>
        private string ToXmlString()
        {
            try
            {
                XmlSerializer XMLSerializer = new XmlSerializer(typeof(ToolGlobalOptions));
                StringWriter datei = new StringWriter();

                XMLSerializer.Serialize(datei, this);
                datei.Close();

                return datei.ToString();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "Error XML serializer");
                return null;
            }
        }

        /// <summary>
        /// An empty string yields a fresh object with constructor defaults. Deserialization errors
        /// are not caught here and reach the caller.
        /// </summary>
        internal static ToolGlobalOptions FromXmlString(string serialString)
        {
            XmlSerializer XMLSerializer = new XmlSerializer(typeof(ToolGlobalOptions));
            ToolGlobalOptions rv;

            if (serialString == "")
                rv = new ToolGlobalOptions();
            else
            {
                StringReader datei = new StringReader(serialString);

                rv = XMLSerializer.Deserialize(datei) as ToolGlobalOptions;
                datei.Close();
            }
            return rv;
        }
        #endregion
    }
    #endregion
}
