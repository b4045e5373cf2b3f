namespace LorroRen.Model
{
    /// <summary>
    /// A language as the user information screen lists it, copied from LanguageDetails.
    /// </summary>
    public class LanguageDetailsFull : LanguageDetails
    {
    }
}
