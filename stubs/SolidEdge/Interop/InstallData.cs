// Stand-in for Solid Edge (not rebuilt): SolidEdgeInstallData_VALRETIA. The answers come from the
// environment variables SE_STANDIN_VERSION (e.g. "226.00.00.000", default major 226) and
// SE_STANDIN_LANGUAGE (LCID like 1033 or a culture name like de-DE, default en-US), see SEStandIn.Settings.
namespace SolidEdgeInstallData_VALRETIA
{
    public partial interface ISEInstallData
    {
        string GetVersion();
        int GetMajorVersion();
        int GetLanguageID();
        int GetRuntimeLanguageID();
        string GetLanguage();
    }

    /// <summary>Creatable (New SEInstallData) like the interop's co-class.</summary>
    public partial class SEInstallData : ISEInstallData
    {
        public string GetVersion() { return SEStandIn.Settings.Version + " (Solid Edge stand-in)"; }
        public int GetMajorVersion() { return SEStandIn.Settings.VersionPart(0); }
        public int GetLanguageID() { return SEStandIn.Settings.LanguageID; }
        public int GetRuntimeLanguageID() { return SEStandIn.Settings.LanguageID; }
        public string GetLanguage() { return System.Globalization.CultureInfo.GetCultureInfo(SEStandIn.Settings.LanguageID).Name; }
    }

    public partial class SEInstallDataClass : SEInstallData { }
}
