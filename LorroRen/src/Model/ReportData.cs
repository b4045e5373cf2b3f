/*
 * Holds one row per log date, with its log count and blocked count as strings.
 */
namespace BeldaZo.Model
{
    public class ReportData
    {
        public string SINumber { get; set; }
        public string LogDate { get; set; }
        public string LogCount { get; set; }
        public string BlockedCount { get; set; }
    }
}
