namespace LorroRen.Model
{
    /// <summary>
    /// A language as the user information screen lists it, copied from LanguageDetails.
    /// </summary>
    public class LanguageDetailsFull
    {
        public int LanguageId { get; set; }
        public string Language { get; set; }
        public string LanguageName { get; set; }
        public string LanguageCode { get; set; }
    }
}
