using System.Collections.Generic;
using BeldaZo.ViewModel.Admin;

namespace LorroRen.Model
{
    /// <summary>
    /// RetrieveUserDetails' reply: the user's serials.
    /// </summary>
    public class BeldaZoUserDetails
    {
        public List<UserInfoViewModel.Serial> Serials { get; set; }
    }
}
