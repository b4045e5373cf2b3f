/*
 * Holds one row: a setting name and its count, both kept as strings.
 */
namespace BeldaZo.Model
{
    public class Group
    {
        public string SINumber { get; set; }
        public string SettingName { get; set; }
        public string Count { get; set; }
    }
}
