namespace LorroRen.Model
{
    /// <summary>
    /// One settings profile of the user, as GetSettingsListComplete lists them (ID, FriendlyName,
    /// Description: the fields of BeldaZo.Model.SettingsData).
    /// </summary>
    public class SettingItemComplete : BeldaZo.Model.SettingsData
    {
    }
}
