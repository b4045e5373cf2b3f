namespace LorroRen.Common
{
    /// <summary>
    /// What AppSettings.json holds, in memory. CheckNewUpdates.LoadVersionDetails reads the file
    /// into it (or these defaults when there is none); SaveSettingsHistory writes it back.
    /// </summary>
    public static class AppSettings
    {
        public static string Company = "Dratavex";
        public static string Productname = "BeldaZo Windows";
        public static string Version = string.Empty;
    }
}
