/*
 * Reports whether the machine is online by first asking WinINet for its connection state and, only
 * when that call succeeds, trying a live connection to a fixed URL.
 */
using System.Runtime.InteropServices;

namespace BeldaZoTree
{
  public class InternetConnectionCheck
  {
    [DllImport("WININET", CharSet = CharSet.Auto)]
    private static extern bool InternetGetConnectedState(ref InternetConnectionState lpdwFlags, int dwReserved);

    [DllImport("wininet.dll", SetLastError = true)]
    private static extern bool InternetCheckConnection(string lpszUrl, int dwFlags, int dwReserved);
    
    
    public static bool IsInternetConnected()
    {
      InternetConnectionState state_flags = 0;
      bool Success = InternetGetConnectedState(ref state_flags, 0);

      if (Success)
      {
        // Flag 1 forces a real connection attempt, so this can still return false after the state
        // check passed.
        Success = InternetCheckConnection("http://www.google.com", 1, 0);
      }

      return Success;
    }
  }



}
