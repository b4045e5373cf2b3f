/*
 * Holds one usage row with its SINumber, Category and Count.
 */
namespace BeldaZo.Model
{
    public class Usage
    {
        public int SINumber { get; set; }

        public string Category { get; set; }

        public int Count { get; set; }
    }
}
