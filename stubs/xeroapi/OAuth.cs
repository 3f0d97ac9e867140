// Stand-in for the OAuth 1.0a part of XeroAPI.Net and its DevDefined.OAuth library, which the package
// registry does not serve. Only the types and members that the Xero plug-in (ixroVel.Xero) calls are here.
// It does the real work: HMAC-SHA1 signed HTTP requests for the request token, the authorisation address
// and the access token exchange, against the addresses of XeroApiEndpoints.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using DevDefined.OAuth.Consumer;
using DevDefined.OAuth.Framework;
using DevDefined.OAuth.Logging;
using DevDefined.OAuth.Storage.Basic;

namespace DevDefined.OAuth.Framework
{
	public interface IToken
	{
		string Token { get; }
		string TokenSecret { get; }
	}

	/// <summary>A refused OAuth step; Report holds the service's reply (e.g. oauth_problem=token_rejected).</summary>
	public class OAuthException : Exception
	{
		public OAuthException(string message, string report) : base(message) { Report = report; }
		public string Report { get; private set; }
	}
}

namespace DevDefined.OAuth.Storage.Basic
{
	public class RequestToken : IToken
	{
		public string Token { get; set; }
		public string TokenSecret { get; set; }
	}

	public class AccessToken : IToken
	{
		public string Token { get; set; }
		public string TokenSecret { get; set; }
	}

	public interface ITokenRepository
	{
		IToken RequestToken { get; set; }
		AccessToken AccessToken { get; set; }
	}

	public class InMemoryTokenRepository : ITokenRepository
	{
		public IToken RequestToken { get; set; }
		public AccessToken AccessToken { get; set; }
	}
}

namespace DevDefined.OAuth.Logging
{
	public interface IMessageLogger
	{
		void LogMessage(string request, string response);
	}

	/// <summary>Writes each request and the status of its reply to the trace listeners.</summary>
	public class DebugMessageLogger : IMessageLogger
	{
		public void LogMessage(string request, string response)
		{
			Trace.WriteLine(request + " -> " + response);
		}
	}
}

namespace DevDefined.OAuth.Consumer
{
	public interface IOAuthSession
	{
		IMessageLogger MessageLogger { get; set; }
		IToken GetRequestToken();
		string GetUserAuthorizationUrl();
		AccessToken ExchangeRequestTokenForAccessToken(string verificationCode);
	}
}

namespace XeroApi.OAuth
{
	/// <summary>
	/// The service's addresses. Setting: the environment variable XEROAPI_BASE_URL (e.g. http://127.0.0.1:8765/)
	/// points them all at another server; unset, they are the service's own.
	/// </summary>
	public static class XeroApiEndpoints
	{
		public static Uri BaseUri
		{
			get { return new Uri(Environment.GetEnvironmentVariable("XEROAPI_BASE_URL") ?? "https://api.xero.com/"); }
		}
		public static Uri RequestTokenUri { get { return new Uri(BaseUri, "oauth/RequestToken"); } }
		public static Uri AuthorizeUri { get { return new Uri(BaseUri, "oauth/Authorize"); } }
		public static Uri AccessTokenUri { get { return new Uri(BaseUri, "oauth/AccessToken"); } }
		public static Uri CoreApiBaseUri { get { return new Uri(BaseUri, "api.xro/2.0/"); } }
	}

	/// <summary>A public application's session: three-legged OAuth 1.0a with HMAC-SHA1 signatures.</summary>
	public class XeroApiPublicSession : IOAuthSession
	{
		public XeroApiPublicSession(string userAgent, string consumerKey, string consumerSecret, ITokenRepository tokenRepository)
		{
			_userAgent = userAgent;
			_consumerKey = consumerKey;
			_consumerSecret = consumerSecret;
			_tokens = tokenRepository;
		}

		public IMessageLogger MessageLogger { get; set; }

		public IToken GetRequestToken()
		{
			var reply = _TokenRequest(XeroApiEndpoints.RequestTokenUri, null, new Dictionary<string, string> { { "oauth_callback", "oob" } });
			_tokens.RequestToken = new RequestToken { Token = reply["oauth_token"], TokenSecret = reply["oauth_token_secret"] };
			return _tokens.RequestToken;
		}

		public string GetUserAuthorizationUrl()
		{
			return XeroApiEndpoints.AuthorizeUri + "?oauth_token=" + Escape(_tokens.RequestToken.Token);
		}

		public AccessToken ExchangeRequestTokenForAccessToken(string verificationCode)
		{
			var reply = _TokenRequest(XeroApiEndpoints.AccessTokenUri, _tokens.RequestToken, new Dictionary<string, string> { { "oauth_verifier", verificationCode } });
			_tokens.AccessToken = new AccessToken { Token = reply["oauth_token"], TokenSecret = reply["oauth_token_secret"] };
			return _tokens.AccessToken;
		}

		/// <summary>A GET signed with the access token; returns the status and the body of the reply.</summary>
		internal HttpStatusCode Get(Uri uri, out string content)
		{
			return _Send(uri, _tokens.AccessToken, null, out content);
		}

		private Dictionary<string, string> _TokenRequest(Uri uri, IToken token, Dictionary<string, string> extra)
		{
			string content;
			var status = _Send(uri, token, extra, out content);
			if (status != HttpStatusCode.OK)
				throw new OAuthException("The OAuth request to " + uri + " was refused (" + (int)status + ").", content);
			var reply = content.Split('&').Select(p => p.Split(new[] { '=' }, 2)).Where(p => p.Length == 2)
				.ToDictionary(p => Uri.UnescapeDataString(p[0]), p => Uri.UnescapeDataString(p[1]));
			if (!reply.ContainsKey("oauth_token") || !reply.ContainsKey("oauth_token_secret"))
				throw new OAuthException("The OAuth reply from " + uri + " holds no token.", content);
			return reply;
		}

		private HttpStatusCode _Send(Uri uri, IToken token, Dictionary<string, string> extra, out string content)
		{
			var oauth = new SortedDictionary<string, string>(StringComparer.Ordinal)
			{
				{ "oauth_consumer_key", _consumerKey },
				{ "oauth_nonce", Guid.NewGuid().ToString("N") },
				{ "oauth_signature_method", "HMAC-SHA1" },
				{ "oauth_timestamp", ((long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds).ToString() },
				{ "oauth_version", "1.0" },
			};
			if (token != null)
				oauth["oauth_token"] = token.Token;
			if (extra != null)
				foreach (var kv in extra)
					oauth[kv.Key] = kv.Value;
			oauth["oauth_signature"] = Sign("GET", uri, oauth, _consumerSecret, token == null ? null : token.TokenSecret);

			var request = (HttpWebRequest)WebRequest.Create(uri);
			request.Method = "GET";
			request.UserAgent = _userAgent;
			request.Headers[HttpRequestHeader.Authorization] = "OAuth " + string.Join(", ", oauth.Select(kv => Escape(kv.Key) + "=\"" + Escape(kv.Value) + "\""));
			HttpWebResponse response;
			try
			{
				response = (HttpWebResponse)request.GetResponse();
			}
			catch (WebException ex) when (ex.Response != null)
			{
				response = (HttpWebResponse)ex.Response;
			}
			using (response)
			using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
			{
				content = reader.ReadToEnd();
				if (MessageLogger != null)
					MessageLogger.LogMessage("GET " + uri, ((int)response.StatusCode).ToString());
				return response.StatusCode;
			}
		}

		/// <summary>The HMAC-SHA1 signature of RFC 5849 over the method, the address and all parameters (query and OAuth).</summary>
		internal static string Sign(string method, Uri uri, IDictionary<string, string> oauth, string consumerSecret, string tokenSecret)
		{
			var parameters = oauth.Where(kv => kv.Key != "oauth_signature").Select(kv => new[] { Escape(kv.Key), Escape(kv.Value) }).ToList();
			foreach (var pair in uri.Query.TrimStart('?').Split(new[] { '&' }, StringSplitOptions.RemoveEmptyEntries))
			{
				var kv = pair.Split(new[] { '=' }, 2);
				parameters.Add(new[] { Escape(Uri.UnescapeDataString(kv[0])), Escape(kv.Length > 1 ? Uri.UnescapeDataString(kv[1]) : "") });
			}
			var normalized = string.Join("&", parameters.OrderBy(p => p[0], StringComparer.Ordinal).ThenBy(p => p[1], StringComparer.Ordinal).Select(p => p[0] + "=" + p[1]));
			var baseUri = uri.GetLeftPart(UriPartial.Path);
			var baseString = method + "&" + Escape(baseUri) + "&" + Escape(normalized);
			using (var hmac = new HMACSHA1(Encoding.ASCII.GetBytes(Escape(consumerSecret) + "&" + Escape(tokenSecret ?? ""))))
			{
				return Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(baseString)));
			}
		}

		/// <summary>Percent-encoding of RFC 3986 (all but the unreserved characters), as OAuth 1.0a requires.</summary>
		internal static string Escape(string value)
		{
			return Uri.EscapeDataString(value ?? "");
		}

		private readonly string _userAgent;
		private readonly string _consumerKey;
		private readonly string _consumerSecret;
		private readonly ITokenRepository _tokens;
	}
}
