namespace VALRETIA.SETool.DraftBackground
{
    using System;
    using System.Collections.Generic;
    using System.Windows.Forms;

    internal class ToolCommands : VALRETIA.ToolsBase.ToolCommandsBase
    {

        #region Init Methods
        /// <summary>
        /// Create all commands and define them.
        /// </summary>
        /// <returns>list of toolcommands</returns>
        private List<VALRETIA.ToolsBase.CommandDefinition> InitCommandList()
        {
            // Collects lookup failures across all keys; a message box is already shown for each
            // one.
            bool FoundError = false;                            // Fehler bei der Abfrage der Sprachinfo
            List<VALRETIA.ToolsBase.CommandDefinition> RetList = new List<VALRETIA.ToolsBase.CommandDefinition>();

            // With TestActivation set, GetActivation checks the command ID instead of enabling
            // every command.
            TestActivation = true;

            if (!ToolBase.MY_TOOL_HAS_COMMANDS)
                return RetList;

            // Commandos definieren
            int i;
            VALRETIA.ToolsBase.CommandDefinition CDef;
            // One definition is created per enum value, so definition i belongs to command ID i.
            for (i = 0; i < Enum.GetValues(typeof(ToolBase.ECommandId)).Length; i++)      // für alle Commandos
            {
                CDef = new VALRETIA.ToolsBase.CommandDefinition(i);
                // Indizes 0 bis _CommandDefinitions.Count - 1      (_CommandDefinitions.Count darf hier nicht verwendet werden, da erst die Collection aufgebaut wird)
                CDef.CommandText = GetLangText(CDef, "CmdText", ref FoundError);           // Commandtext fuer EdgeBar-Menü

                CDef.CommandToolTip = GetLangText(CDef, "CmdToolTip", ref FoundError);         // Tooltip fuer EdgeBar-Button

                CDef.CommandGroup = GetLangText(CDef, "CmdGroup", ref FoundError);          // Befehlsgruppe

                CDef.CommandIcon = GetLangText(CDef, "CmdIcon", ref FoundError);           // Command Icon für EdgeBar-Menü und Button

                CDef.CommandStyle = GetLangInt(CDef, "CmdStyle", ref FoundError);           // Style für den Button

                CDef.CommandStatusText = GetLangText(CDef, "CmdStatusText", ref FoundError);      // Statustext

                RetList.Add(CDef);                                                      // ab in die Liste
            }

            #region definition individuell pro Befehl
            // The settings below index by enum value, which works only because the loop added
            // definitions in enum order.
            RetList[(int)ToolBase.ECommandId.BackgroundSheets].RunAndTerminate = false;      // Ein Durchlauf pro Programmausführung? true: Icon im Bar ist dann kein Switch
            RetList[(int)ToolBase.ECommandId.BackgroundSheets].DoMouseEvents = false;      // auf Mouse-Ereignisse soll reagiert werden?
            RetList[(int)ToolBase.ECommandId.BackgroundSheets].DoKeyboardEvents = false;       // auf Keyboard-Ereignisse soll reagiert werden?
            RetList[(int)ToolBase.ECommandId.BackgroundSheets].Behavior = new ToolBehavior_Updater();
            RetList[(int)ToolBase.ECommandId.BackgroundSheets].DialogTypes.Add(typeof(View.SEUpdaterForm1));
            RetList[(int)ToolBase.ECommandId.BackgroundSheets].DoDialog = true;
            #endregion

            return RetList;
        }



        /// <summary>
        /// Create the enviroments for the commands
        /// </summary>
        /// <returns>list of the command environments</returns>
        private List<VALRETIA.ToolsBase.EnvCommands> InitEnvironmentList()
        {
            List<VALRETIA.ToolsBase.EnvCommands> RetList = new List<VALRETIA.ToolsBase.EnvCommands>();

            // No environments are registered when there are no commands.
            if (_CommandDefinitions.Count <= 0)
                return RetList;

            RetList.Add(new VALRETIA.ToolsBase.EnvCommands()
            {
                Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower(),      // Draft environment
                CommandIDs = new System.Collections.ObjectModel.Collection<int>()
                    {
                        (int)ToolBase.ECommandId.BackgroundSheets
                    }
            });
              
            return RetList;
        }


        /// <summary>
        /// get the string of the command from language ini
        /// </summary>
        /// <param name="CDef">the command definition</param>
        /// <param name="name">the name</param>
        /// <param name="FoundError">is true, when not loaded</param>
        /// <returns>the string</returns>
        private string GetLangText(VALRETIA.ToolsBase.CommandDefinition CDef, string name, ref bool FoundError)
        {
            int RC = 0;                 // RC aus NLS-Funktion
            // The key has the form "<section>.<name>", for example "<section>.CmdText".
            string NLKey = string.Format("{0}.{1}", CDef.CommandNLSSection, name);       // NL-Dictionary-Key incl. Subsitute
            string RetStr = VALRETIATool.ToolNls.GetNLString(NLKey, ref RC);           // NL-Handler

            // Short-circuit OR: after the first error, ShowLangFileError no longer runs, so only
            // the first missing key is reported.
            FoundError = FoundError || ShowLangFileError(RC, NLKey);     // Falls Fehler wird eine MsgBox ausgegeben

            return RetStr;
        }

        /// <summary>
        /// get the integer value of the command from language ini
        /// </summary>
        /// <param name="CDef">the command definition</param>
        /// <param name="name">the name</param>
        /// <param name="FoundError">is true, when not loaded</param>
        /// <returns>the string</returns>
        private int GetLangInt(VALRETIA.ToolsBase.CommandDefinition CDef, string name, ref bool FoundError)
        {
            int RC = 0;                 // RC aus NLS-Funktion
            string NLKey = string.Format("{0}.{1}", CDef.CommandNLSSection, name);       // NL-Dictionary-Key incl. Subsitute
            int RetInt = VALRETIATool.ToolNls.GetNLInt(NLKey, ref RC);                                         // NL-Handler

            FoundError = FoundError || ShowLangFileError(RC, NLKey);     // Falls Fehler wird eine MsgBox ausgegeben

            return RetInt;
        }


        /// <summary>
        /// check for errors and show a message
        /// </summary>
        /// <param name="RC">the integer code</param>
        /// <param name="Tip">the what is wrong</param>
        /// <returns>true, when not loaded</returns>
        private bool ShowLangFileError(int RC, string Tip)
        {
            bool FoundError = false;
            string Msg = "";

            // RC 0 means success; any other code shows a warning, with an empty message for codes
            // other than 1 to 3.
            if (RC != 0)                // no error
            {
                if (RC == 1)            // key not found
                    Msg = "Key: " + Tip + " not found";
                else if (RC == 2)       // substitute error
                    Msg = "Substitute error: " + Tip;
                else if (RC == 3)       // value error
                    Msg = "Value error: " + Tip;

                MessageBox.Show(Msg, "DftBg", MessageBoxButtons.OK, MessageBoxIcon.Warning);

                FoundError = true;
            }

            return FoundError;
        }

        #endregion


        #region Konstruktor
        /// <summary>
        /// initialize the commands
        /// </summary>
        internal ToolCommands()
        {

            // Commands must be built first, because InitEnvironmentList checks
            // _CommandDefinitions.Count.
            _CommandDefinitions = InitCommandList();                                // Befehle
            _Environments = InitEnvironmentList();                                  // Environment
        }
        #endregion


        #region overridden methods
        public override int GetActivation(int CmdId, SolidEdgeFramework_VALRETIA.Application SEApplication)
        {
            // With activation testing off, every command is enabled; otherwise only
            // BackgroundSheets is.
            if (!TestActivation)
                return 1;

            if (CmdId == (int)ToolBase.ECommandId.BackgroundSheets)
            {
                return 1;
            }
            else
                return 0;             
        }
        #endregion

    }
}
