namespace UnInstallPassword.Models
{
    /// <summary>
    /// User Info
    /// </summary>
    public class UserInformation
    {

        /// <summary>
        /// Username 
        /// </summary>
        public string Username { get; set; }

        /// <summary>
        /// FirstName
        /// </summary>
        public string FirstName { get; set; }

        /// <summary>
        /// LastName
        /// </summary>
        public string LastName { get; set; }


        /// <summary>
        /// Email
        /// </summary>
        public string Email { get; set; }


        /// <summary>
        /// SignupType
        /// </summary>
        public string SignupType { get; set; }


    }
}
