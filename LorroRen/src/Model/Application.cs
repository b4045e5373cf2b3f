/*
 * Holds one row: an application name and its count, both kept as strings.
 */
namespace BeldaZo.Model
{
    public class Application
    {
        public string SINumber { get; set; }
        public string AppName { get; set; }
        public string Count { get; set; }
    }
}
