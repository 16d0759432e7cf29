// Stand-in for a central site's distributed-capture web service, which remote sites call over
// HTTP. It listens on 127.0.0.1 at http://127.0.0.1:PORT/PATH/ and answers the operations of its
// table Operations, each one GET of PATH/<operation>: "ping" (the service runs) and "siteinfo"
// (the central site's identity as XML). With a user set, a request without that user's basic
// credentials gets 401. Further operations are added to Operations.
using System;
using System.Collections.Generic;
using System.Net;
using System.Security;
using System.Text;
using System.Threading;

namespace AcisCentralSite
{
	public partial class CentralSiteServer : IDisposable
	{
		private readonly HttpListener m_oListener = new HttpListener();
		private readonly Thread m_oThread;

		/// <summary>The answers of the service by operation name: the request in, the answer's text out.</summary>
		public readonly Dictionary<string, Func<HttpListenerContext, string>> Operations =
			new Dictionary<string, Func<HttpListenerContext, string>>(StringComparer.OrdinalIgnoreCase);

		public CentralSiteServer(int nPort, string strPath, Guid oSiteGuid, string strSiteName, string strUserName, string strPassword)
		{
			SiteGuid = oSiteGuid;
			SiteName = strSiteName;
			UserName = strUserName ?? string.Empty;
			Password = strPassword ?? string.Empty;
			Url = string.Format("http://127.0.0.1:{0}/{1}/", nPort, strPath.Trim('/'));
			Operations["ping"] = oContext => "OK";
			Operations["siteinfo"] = oContext => string.Format("<SiteInfo SiteGuid=\"{0}\" SiteName=\"{1}\" SiteID=\"{2}\" ACVersion=\"{3}\"/>",
				SiteGuid.ToString("B").ToUpper(), SecurityElement.Escape(SiteName), SiteID, ACVersion);
			m_oListener.Prefixes.Add(Url);
			m_oListener.Start();
			m_oThread = new Thread(Serve) { IsBackground = true };
			m_oThread.Start();
		}

		public string Url { get; private set; }
		public Guid SiteGuid { get; private set; }
		public string SiteName { get; private set; }
		public int SiteID { get; set; } = 1;
		public string ACVersion { get; set; } = "10.0";
		public string UserName { get; private set; }
		public string Password { get; private set; }

		/// <summary>How many requests the service has answered (any status).</summary>
		public int Requests { get; private set; }

		private void Serve()
		{
			while (m_oListener.IsListening)
			{
				HttpListenerContext oContext;
				try
				{
					oContext = m_oListener.GetContext();
				}
				catch (Exception)
				{
					return;
				}
				Answer(oContext);
			}
		}

		private void Answer(HttpListenerContext oContext)
		{
			Requests++;
			string strOperation = oContext.Request.Url.AbsolutePath.Substring(new Uri(Url).AbsolutePath.Length).Trim('/');
			Func<HttpListenerContext, string> oOperation;
			string strAnswer = string.Empty;
			if (!Authorized(oContext.Request.Headers["Authorization"]))
			{
				oContext.Response.StatusCode = 401;
				oContext.Response.AddHeader("WWW-Authenticate", "Basic realm=\"" + SiteName + "\"");
			}
			else if (!Operations.TryGetValue(strOperation, out oOperation))
			{
				oContext.Response.StatusCode = 404;
			}
			else
			{
				try
				{
					strAnswer = oOperation(oContext);
				}
				catch (Exception oException)
				{
					oContext.Response.StatusCode = 500;
					strAnswer = oException.Message;
				}
			}
			Console.WriteLine("{0} {1} -> {2}", oContext.Request.HttpMethod, oContext.Request.Url.AbsolutePath, oContext.Response.StatusCode);
			byte[] abAnswer = Encoding.UTF8.GetBytes(strAnswer);
			oContext.Response.ContentType = "text/xml; charset=utf-8";
			oContext.Response.ContentLength64 = abAnswer.Length;
			oContext.Response.OutputStream.Write(abAnswer, 0, abAnswer.Length);
			oContext.Response.Close();
		}

		private bool Authorized(string strAuthorization)
		{
			if (UserName.Length == 0)
			{
				return true;
			}
			string strExpected = "Basic " + Convert.ToBase64String(Encoding.UTF8.GetBytes(UserName + ":" + Password));
			return strAuthorization == strExpected;
		}

		public void Dispose()
		{
			m_oListener.Close();
		}
	}
}
