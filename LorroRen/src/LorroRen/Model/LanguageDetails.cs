namespace LorroRen.Model
{
    /// <summary>
    /// One language that AvailableLanguage offers.
    /// </summary>
    public class LanguageDetails
    {
        public int LanguageId { get; set; }
        public string Language { get; set; }
        public string LanguageName { get; set; }
        public string LanguageCode { get; set; }
    }
}
