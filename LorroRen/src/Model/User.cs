/*
 * Carries login input: user name, password and remember flag.
 */
namespace BeldaZo.Model
{
    public class User
    {
        public string UserName { get; set; }

        public string Password { get; set; }

        public bool IsRemember { get; set; }
    }
}
