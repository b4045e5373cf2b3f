namespace LorroRen.Model
{
    /// <summary>
    /// The user with account details, as RetreiveUserInfo returns it: licence activations bought
    /// and used, the serial and the creation date.
    /// </summary>
    public class BeldaZoUserInfoEx : BeldaZoUserInfo
    {
        public string userPassword { get; set; }
        public string createdOn { get; set; }
        public string activations { get; set; }
        public string used { get; set; }
        public string serial { get; set; }
    }
}
