// Stand-in for Intuit's IPP .NET SDK (QuickBooks Online API v3): the service context, OAuth 1.0a
// request signing (HMAC-SHA1), the data and report services, and SdkException, with only the members
// that the QuickBooks plug-in (ixroVel) calls. Requests go to IppConfiguration.BaseUrl.Qbo, which
// the environment variable IPP_BASE_URL sets (default: the service's own address).
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;
using System.Xml.Serialization;
using Intuit.Ipp.Data;
using Intuit.Ipp.Security;

namespace Intuit.Ipp.Exception
{
    public class SdkException : System.Exception
    {
        public SdkException(string message) : base(message) { }
        public SdkException(string message, System.Exception innerException) : base(message, innerException) { }
    }
}

namespace Intuit.Ipp.Security
{
    public class OAuthRequestValidator
    {
        private readonly string _accessToken, _accessTokenSecret, _consumerKey, _consumerSecret;

        public OAuthRequestValidator(string accessToken, string accessTokenSecret, string consumerKey, string consumerSecret)
        {
            _accessToken = accessToken;
            _accessTokenSecret = accessTokenSecret;
            _consumerKey = consumerKey;
            _consumerSecret = consumerSecret;
        }

        /// <summary>Returns the Authorization header value for a request.</summary>
        internal string Authorize(string method, Uri uri, IEnumerable<KeyValuePair<string, string>> query)
        {
            var oauth = new SortedDictionary<string, string>(StringComparer.Ordinal)
            {
                { "oauth_consumer_key", _consumerKey ?? "" },
                { "oauth_nonce", Guid.NewGuid().ToString("N") },
                { "oauth_signature_method", "HMAC-SHA1" },
                { "oauth_timestamp", ((long)(DateTime.UtcNow - new DateTime(1970, 1, 1)).TotalSeconds).ToString(CultureInfo.InvariantCulture) },
                { "oauth_token", _accessToken ?? "" },
                { "oauth_version", "1.0" },
            };
            string normalized = string.Join("&", oauth.Concat(query)
                .Select(p => Encode(p.Key) + "=" + Encode(p.Value))
                .OrderBy(s => s, StringComparer.Ordinal));
            string baseString = method.ToUpperInvariant() + "&" +
                Encode(uri.Scheme.ToLowerInvariant() + "://" + uri.Authority.ToLowerInvariant() + uri.AbsolutePath) + "&" + Encode(normalized);
            using (var hmac = new HMACSHA1(Encoding.ASCII.GetBytes(Encode(_consumerSecret ?? "") + "&" + Encode(_accessTokenSecret ?? ""))))
            {
                oauth["oauth_signature"] = Convert.ToBase64String(hmac.ComputeHash(Encoding.ASCII.GetBytes(baseString)));
            }
            return "OAuth " + string.Join(", ", oauth.Select(p => p.Key + "=\"" + Encode(p.Value) + "\""));
        }

        /// <summary>RFC 3986 percent-encoding, as OAuth 1.0a requires.</summary>
        internal static string Encode(string s)
        {
            var sb = new StringBuilder();
            foreach (byte b in Encoding.UTF8.GetBytes(s))
            {
                char c = (char)b;
                if ((c >= 'A' && c <= 'Z') || (c >= 'a' && c <= 'z') || (c >= '0' && c <= '9') || c == '-' || c == '.' || c == '_' || c == '~')
                    sb.Append(c);
                else
                    sb.Append('%').Append(b.ToString("X2"));
            }
            return sb.ToString();
        }
    }
}

namespace Intuit.Ipp.Core
{
    public enum IntuitServicesType { QBO }

    public class BaseUrl
    {
        public string Qbo { get; set; }
    }

    public class IppConfiguration
    {
        public BaseUrl BaseUrl { get; } = new BaseUrl
        {
            Qbo = Environment.GetEnvironmentVariable("IPP_BASE_URL") ?? "https://quickbooks.api.intuit.com/"
        };
    }

    public class ServiceContext
    {
        public ServiceContext(string appToken, string realmId, IntuitServicesType serviceType, OAuthRequestValidator requestValidator)
        {
            RealmId = realmId;
            RequestValidator = requestValidator;
        }

        public string RealmId { get; }
        public OAuthRequestValidator RequestValidator { get; }
        public IppConfiguration IppConfiguration { get; } = new IppConfiguration();

        /// <summary>Sends a signed GET to v3/company/{realm}/{resource} and returns the XML reply's root.</summary>
        internal XElement Get(string resource, IList<KeyValuePair<string, string>> query)
        {
            string url = IppConfiguration.BaseUrl.Qbo.TrimEnd('/') + "/v3/company/" + OAuthRequestValidator.Encode(RealmId ?? "") + "/" + resource;
            if (query.Count > 0)
                url += "?" + string.Join("&", query.Select(p => OAuthRequestValidator.Encode(p.Key) + "=" + OAuthRequestValidator.Encode(p.Value)));
            try
            {
                var uri = new Uri(url);
                var request = (HttpWebRequest)WebRequest.Create(uri);
                request.Accept = "application/xml";
                request.Headers[HttpRequestHeader.Authorization] = RequestValidator.Authorize("GET", uri, query);
                using (var response = request.GetResponse())
                using (var stream = response.GetResponseStream())
                {
                    return XDocument.Load(stream).Root;
                }
            }
            catch (WebException ex)
            {
                string body = "";
                if (ex.Response != null)
                    using (var reader = new StreamReader(ex.Response.GetResponseStream()))
                        body = reader.ReadToEnd();
                throw new Intuit.Ipp.Exception.SdkException("Request to " + url + " failed: " + ex.Message + " " + body, ex);
            }
            catch (System.Exception ex) when (ex is System.Xml.XmlException || ex is UriFormatException)
            {
                throw new Intuit.Ipp.Exception.SdkException("Invalid request or reply for " + url + ": " + ex.Message, ex);
            }
        }
    }
}

namespace Intuit.Ipp.DataService
{
    using Intuit.Ipp.Core;

    public class DataService
    {
        private readonly ServiceContext _context;

        public DataService(ServiceContext context)
        {
            _context = context;
        }

        /// <summary>Runs "select * from {Entity} startPosition n maxResults m" and returns that page.</summary>
        public ReadOnlyCollection<T> FindAll<T>(T entity, int startPosition = 1, int maxResults = 500)
        {
            string name = typeof(T).Name;
            string query = string.Format(CultureInfo.InvariantCulture, "select * from {0} startPosition {1} maxResults {2}", name, startPosition, maxResults);
            XElement root = _context.Get("query", new List<KeyValuePair<string, string>> { new KeyValuePair<string, string>("query", query) });
            var serializer = new XmlSerializer(typeof(T), new XmlRootAttribute(name) { Namespace = Ns.V3 });
            try
            {
                return root.Descendants().Where(e => e.Name.LocalName == name)
                    .Select(e => (T)serializer.Deserialize(e.CreateReader())).ToList().AsReadOnly();
            }
            catch (InvalidOperationException ex)
            {
                throw new Intuit.Ipp.Exception.SdkException("Could not read the " + name + " reply: " + ex.InnerException?.Message, ex);
            }
        }
    }
}

namespace Intuit.Ipp.ReportService
{
    using Intuit.Ipp.Core;

    public class ReportService
    {
        private readonly ServiceContext _context;

        public ReportService(ServiceContext context)
        {
            _context = context;
        }

        public string start_date { get; set; }
        public string end_date { get; set; }

        /// <summary>Fetches v3/company/{realm}/reports/{reportName} for start_date..end_date.</summary>
        public Report ExecuteReport(string reportName)
        {
            var query = new List<KeyValuePair<string, string>>();
            if (start_date != null) query.Add(new KeyValuePair<string, string>("start_date", start_date));
            if (end_date != null) query.Add(new KeyValuePair<string, string>("end_date", end_date));
            XElement root = _context.Get("reports/" + reportName, query);
            if (root.Name.LocalName != "Report")
                throw new Intuit.Ipp.Exception.SdkException("The reply is not a report: " + root.Name.LocalName);
            return new Report { Rows = ReadRows(root) };
        }

        private static Row[] ReadRows(XElement parent)
        {
            XElement rows = parent.Elements().FirstOrDefault(e => e.Name.LocalName == "Rows");
            return rows?.Elements().Where(e => e.Name.LocalName == "Row").Select(ReadRow).ToArray();
        }

        private static Row ReadRow(XElement e)
        {
            var row = new Row { group = (string)e.Attribute("group") };
            string type = (string)e.Attribute("type");
            if (type != null)
                row.type = (RowTypeEnum)Enum.Parse(typeof(RowTypeEnum), type, true);
            var objects = new List<object>();
            List<ColData> cols = null;
            foreach (XElement child in e.Elements())
            {
                switch (child.Name.LocalName)
                {
                    case "Header":
                        objects.Add(new Header { ColData = ReadCols(child) });
                        break;
                    case "Summary":
                        objects.Add(new Summary { ColData = ReadCols(child) });
                        break;
                    case "Rows":
                        objects.Add(new Rows { Row = child.Elements().Where(r => r.Name.LocalName == "Row").Select(ReadRow).ToArray() });
                        break;
                    case "ColData":
                        if (cols == null)
                        {
                            cols = new List<ColData>();
                            objects.Add(cols);
                        }
                        cols.Add(ReadCol(child));
                        break;
                }
            }
            row.AnyIntuitObjects = objects.Select(o => o is List<ColData> l ? l.ToArray() : o).ToArray();
            return row;
        }

        private static ColData[] ReadCols(XElement parent)
        {
            return parent.Elements().Where(c => c.Name.LocalName == "ColData").Select(ReadCol).ToArray();
        }

        private static ColData ReadCol(XElement c)
        {
            return new ColData { value = (string)c.Attribute("value"), id = (string)c.Attribute("id") };
        }
    }
}
