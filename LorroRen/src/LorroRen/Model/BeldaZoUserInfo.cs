namespace LorroRen.Model
{
    /// <summary>
    /// The signed-in user as the user web API returns it (LoginandRetreiveUser) and as the app
    /// reads it through CommonSettings.userInfo. status is "ok" or "unverified"; product is "H"
    /// (Home) or "E" (Enterprise); subscription is two letters: A/E (active/expired) then T/L
    /// (trial/licence).
    /// </summary>
    public class BeldaZoUserInfo
    {
        public int userID { get; set; }
        public string username { get; set; }
        public string email { get; set; }
        public string firstName { get; set; }
        public string lastName { get; set; }
        public string language { get; set; }
        public string product { get; set; }
        public string status { get; set; }
        public string subscription { get; set; }
        public string daysLeft { get; set; }
        public string serialStatus { get; set; }
    }
}
