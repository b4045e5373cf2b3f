namespace LorroRen.Model
{
    /// <summary>
    /// One device of the user as GetDevicesForUser lists it. DeviceName is the machine's
    /// ComputerID, FriendlyName the name the user gave it; IsActive is "Yes" or "No".
    /// </summary>
    public class DeviceRecord
    {
        public string ID { get; set; }
        public int UserID { get; set; }
        public string DeviceName { get; set; }
        public string FriendlyName { get; set; }
        public string CreatedOn { get; set; }
        public string DeviceType { get; set; }
        public string IsActive { get; set; }
        public string Photo { get; set; }
        public string SettingsName { get; set; }
    }
}
