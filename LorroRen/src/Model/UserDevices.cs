/*
 * Holds one row: a device, its friendly name and a count, all kept as strings.
 */
namespace BeldaZo.Model
{
    public class UserDevices
    {
        public string SINumber { get; set; }   
        public string Device { get; set; }
        public string FriendlyName { get; set; }
        public string Count { get; set; }
    }
}
