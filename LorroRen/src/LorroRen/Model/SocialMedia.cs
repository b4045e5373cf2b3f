namespace LorroRen.Model
{
    /// <summary>
    /// The sign-in service that SocialLogIn opens (2 is Google, anything else Facebook).
    /// </summary>
    public enum SocialMedia
    {
        FaceBook = 1,
        GooglePlus = 2
    }
}
