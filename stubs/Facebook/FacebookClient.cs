// Stand-in for the Facebook client package (Facebook.FacebookClient, FacebookOAuthResult), which NuGet here does not
// serve: it builds the login address, reads the browser's return address and sends the Graph API calls (Get), the
// members SocialLogIn calls. The Graph API itself can't be reached from the machines here.
using System;
using System.Collections.Specialized;
using System.Linq;
using System.Net;
using System.Web;
using Newtonsoft.Json.Linq;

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
            return new Uri("https://www.facebook.com/dialog/oauth?" + Query(parameters));
        }

        static string Query(object parameters)
        {
            return string.Join("&", parameters.GetType().GetProperties()
                .Select(p => p.Name + "=" + HttpUtility.UrlEncode(Convert.ToString(p.GetValue(parameters, null)))));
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

        // The Graph API's JSON reply, whose members the caller reads as dynamic.
        public object Get(string path, object parameters)
        {
            using (WebClient client = new WebClient())
                return JObject.Parse(client.DownloadString("https://graph.facebook.com" + path + "?" + Query(parameters)));
        }
    }
}
