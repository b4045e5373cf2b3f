// Stand-in for the Facebook client package (Facebook.FacebookClient, FacebookOAuthResult), which NuGet here does not
// serve. Sign-in services are not rebuilt: it builds the login address and reads the browser's return address, as
// SocialLogIn asks; the Graph calls (Get) are refused, so the Facebook sign-in stops there.
using System;
using System.Collections.Specialized;
using System.Linq;
using System.Web;

namespace Facebook
{
    public class FacebookOAuthResult
    {
        public string Code { get; internal set; }
        public bool IsSuccess { get; internal set; }
    }

    public class FacebookClient
    {
        public Uri GetLoginUrl(object parameters)
        {
            string query = string.Join("&", parameters.GetType().GetProperties()
                .Select(p => p.Name + "=" + HttpUtility.UrlEncode(Convert.ToString(p.GetValue(parameters, null)))));
            return new Uri("https://www.facebook.com/dialog/oauth?" + query);
        }

        public bool TryParseOAuthCallbackUrl(Uri url, out FacebookOAuthResult result)
        {
            result = null;
            NameValueCollection values = HttpUtility.ParseQueryString(url.Query.TrimStart('?') + "&" + url.Fragment.TrimStart('#'));
            if (values["code"] == null && values["error"] == null)
                return false;
            result = new FacebookOAuthResult { Code = values["code"], IsSuccess = values["code"] != null };
            return true;
        }

        public object Get(string path, object parameters)
        {
            throw new NotSupportedException("Facebook stand-in: the Graph API (" + path + ") is not available here.");
        }
    }
}
