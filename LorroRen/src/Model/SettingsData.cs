/*
 * Describes one setting by its integer ID, friendly name and description.
 */
namespace BeldaZo.Model
{
    public class SettingsData
    {
        public int ID { get; set; }
        
        public string FriendlyName { get; set; }
        
        public string Description { get; set; }
    }
}
