/*
 * Holds one website row; SINumber, URL and Count are strings.
 */
namespace BeldaZo.Model
{
    public class Website
    {
        public string SINumber { get; set; }

        public string URL { get; set; }

        public string Count { get; set; }
    }
}
