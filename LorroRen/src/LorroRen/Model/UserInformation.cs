namespace LorroRen.Model
{
    /// <summary>
    /// isUserExists' reply: how the account signed up ("normal", "facebook" or "gplus"); null
    /// when there is no such user.
    /// </summary>
    public class UserInformation
    {
        public string SignupType { get; set; }
    }
}
