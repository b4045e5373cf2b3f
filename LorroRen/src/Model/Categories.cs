/*
 * Holds one row: a category and its count, both kept as strings.
 */
namespace BeldaZo.Model
{
    public class Categories
    {
        public string SINumber { get; set; }
        public string Category { get; set; }
        public string Count { get; set; }
    }
}
