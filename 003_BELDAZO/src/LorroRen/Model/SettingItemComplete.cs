namespace LorroRen.Model
{
    /// <summary>
    /// One settings profile of the user, as GetSettingsListComplete lists them.
    /// </summary>
    public class SettingItemComplete
    {
        public int ID { get; set; }
        public string FriendlyName { get; set; }
        public string Description { get; set; }
    }
}
