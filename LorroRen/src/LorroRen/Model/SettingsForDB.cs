namespace LorroRen.Model
{
    /// <summary>
    /// A settings profile as the settings web API stores it; XmlFileName is the key of its zipped
    /// settings XML in the settings bucket.
    /// </summary>
    public class SettingsForDB
    {
        public int UserID { get; set; }
        public int SettingID { get; set; }
        public string FriendlyName { get; set; }
        public string Description { get; set; }
        public string XmlFileName { get; set; }
    }
}
