// Stand-in for the claims-based web sign-in of a SharePoint site (a web login window whose
// cookies the connector then sends). Without a window it requests the site with the current
// Windows credentials, follows the sign-in redirects and hands back the cookies they set.
using System;
using System.Net;

namespace Galtarix.SharePoint.Connector.UI
{
    public class Login
    {
        /// <summary>The cookies of a sign-in at the site; ClaimsException when the site refuses it.</summary>
        public CookieCollection ClaimsBasedWebLogin(Uri url)
        {
            if (url.Scheme != Uri.UriSchemeHttp && url.Scheme != Uri.UriSchemeHttps)
                throw new Exceptions.UnsupportedException("A web sign-in needs an http or https address: " + url);
            var cookies = new CookieContainer();
            var request = (HttpWebRequest)WebRequest.Create(url);
            request.CookieContainer = cookies;
            request.UseDefaultCredentials = true;
            request.AllowAutoRedirect = true;
            try
            {
                using (request.GetResponse()) { }
            }
            catch (WebException e) when (e.Response is HttpWebResponse r &&
                (r.StatusCode == HttpStatusCode.Unauthorized || r.StatusCode == HttpStatusCode.Forbidden))
            {
                throw new Exceptions.ClaimsException(e.Message, e);
            }
            return cookies.GetCookies(url);
        }
    }
}

namespace Galtarix.SharePoint.Connector.UI.Exceptions
{
    public class ClaimsException : Exception
    {
        public ClaimsException(string message, Exception inner) : base(message, inner) { }
    }

    public class UnsupportedException : Exception
    {
        public UnsupportedException(string message) : base(message) { }
    }
}
