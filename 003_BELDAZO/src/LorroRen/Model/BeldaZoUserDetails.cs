using System.Collections.Generic;

namespace LorroRen.Model
{
    /// <summary>
    /// RetrieveUserDetails' reply: the user's serials.
    /// </summary>
    public class BeldaZoUserDetails
    {
        public List<SerialDetails> Serials { get; set; }

        public class SerialDetails
        {
            public string SerialNumber { get; set; }
            public string Activations { get; set; }
            public string DaysLeft { get; set; }
            public string Product { get; set; }
            public string SerialStatus { get; set; }
            public string Used { get; set; }
        }
    }
}
