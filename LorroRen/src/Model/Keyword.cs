/*
 * Holds one row: a keyword and its count, both kept as strings.
 */
namespace BeldaZo.Model
{
    public class Keyword
    {
        public string SINumber { get; set; }
        public string keyword { get; set; }
        public string Count { get; set; }
    }
}
