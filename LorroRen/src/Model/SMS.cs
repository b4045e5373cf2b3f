/*
 * Holds one row: a number and its count, both kept as strings.
 */
namespace BeldaZo.Model
{
    public class SMS
    {
        public string SINumber { get; set; }
        public string Number { get; set; }
        public string Count { get; set; }
    }
}
