/*
 * Holds one row: a log date and its count, both kept as strings.
 */
namespace BeldaZo.Model
{
    public class SMSData
    {
        public string SINumber { get; set; }
        public string LogDate { get; set; }
        public string Count { get; set; }
    }
}
