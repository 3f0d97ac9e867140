/*
 * Talks to a licence server through HTTP form posts. Register sends machine, user and hardware
 * details and turns the reply into a ProductRecord. Unregister sends a serialized ProductRecord
 * and reads an UnregisterStatus from the XML reply. Both build their URL from the base url given
 * to the constructor and send the credentials last passed to SetCredentials, which stay null until
 * it is called. Disconnect installs a process-wide certificate check that accepts a server only
 * when TLS validation reports no errors.
 */
using System;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using System.ComponentModel;
using System.Runtime.InteropServices;
using System.Net.Security;
using System.Collections.Specialized;
using System.Xml;
using System.Text;
using CALLEVAN.Licensing.LicenceClient._Private.Models;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class LicenceServerClient : ILicenceServer
{
	#region Fields

	private ILogWriter logWriter;
	private string url;
	private NetworkCredential networkCreds;
	private static RemoteCertificateValidationCallback customValidation;
	#endregion

	#region Constructors
	[Obsolete("This constructor should never be used.")]
	private LicenceServerClient()
	{
	}

	public LicenceServerClient(ILogWriter l_logWriter, string l_url)
	{
		this.logWriter = l_logWriter;
		this.url = l_url;
	}
	#endregion

	#region Methods
	public void SetCredentials(NetworkCredential credentials)
	{
		this.networkCreds = credentials;
	}

	public void Disconnect()
	{
		try
		{
			if (LicenceServerClient.customValidation == null)
			{
				// The delegate is created once and kept in a static field, so repeated calls
				// assign the same instance to the global ServicePointManager setting.
				LicenceServerClient.customValidation = LicenceServerClient.ValidateServerCertificate;
			}
			ServicePointManager.ServerCertificateValidationCallback = LicenceServerClient.customValidation;
		}
		catch (NotImplementedException)
		{
			//Sometimes resource constrained mobile profiles may not implement ServicePointManager
		}
	} 
	/// <summary>
	/// The title is escaped before it goes into the URL. The reply must be XML whose selected node
	/// text names an UnregisterStatus member; a missing node or an unknown name throws.
	/// </summary>
	public UnregisterStatus Unregister(ProductRecord staticInformation)
	{
		IWebTransport webRequestCreator = new FormUploader();
		NameValueCollection parameters = new NameValueCollection();
		string urlFull =
			string.Format(
				StringTable.Get(1410796218),
				this.url,
				Uri.EscapeDataString(staticInformation.Title()));
		string responseMsg = null;

		parameters.Add(StringTable.Get(1410796377), staticInformation.Serialize());
		this.logWriter.Write("Sending request to {0}", urlFull);
		
		// The reply bytes are decoded as ASCII, so any non-ASCII byte becomes a question mark
		// before parsing.
		responseMsg = Encoding.ASCII.GetString(webRequestCreator.PostRequest(urlFull, StringTable.Get(1410796394), parameters, this.networkCreds));
		this.logWriter.Write("Received response back from the remote server: {0}", responseMsg);
		
		XmlDocument xml = new XmlDocument();
		// A null resolver stops LoadXml from fetching any external DTD or entity the reply refers
		// to.
		xml.XmlResolver = null;
		xml.LoadXml(responseMsg);

		return (UnregisterStatus)Enum.Parse(typeof(UnregisterStatus), xml.SelectSingleNode(StringTable.Get(1410796335)).InnerText);
	}

	public ProductRecord Register(
		string productSecret,
		string machineName,
		string userName,
		string identifier,
		string identificationPieces,
		Version productBuild,
		int edition,
		string data,
		bool isVirtMachine,
		bool isAdmin)
	{
		IWebTransport webRequestCreator = new FormUploader();
		NameValueCollection parameters = new NameValueCollection();
		string urlFull = string.Format(StringTable.Get(1410796320), this.url, productSecret);
		string responseMsg = null;

		// Ten form fields are posted. The booleans and the edition are sent as their ToString
		// text, and the last field carries a fixed value from the string table.
		parameters.Add(StringTable.Get(1410796481), machineName);
		parameters.Add(StringTable.Get(1410796520), userName);
		parameters.Add(StringTable.Get(1410796424), identifier);
		parameters.Add(StringTable.Get(1410796472), identificationPieces);
		parameters.Add(StringTable.Get(1410802515), productBuild.ToString());
		parameters.Add(StringTable.Get(1410796453), edition.ToString());
		parameters.Add(StringTable.Get(1410798676), data);
		parameters.Add(StringTable.Get(1410798662), isVirtMachine.ToString());
		parameters.Add(StringTable.Get(1410798709), isAdmin.ToString());
		parameters.Add(StringTable.Get(1410798623), StringTable.Get(1410798602));
		this.logWriter.Write("Sending request to {0} of length {1}", urlFull.Length, urlFull);

		responseMsg = Encoding.ASCII.GetString(webRequestCreator.PostRequest(urlFull, StringTable.Get(1410796394), parameters, this.networkCreds));
		this.logWriter.Write("Received response back from the remote server: {0}", responseMsg);

		// Parsing the reply is left to RecordBase.Deserialize, which also receives the logger.
		return (ProductRecord)RecordBase.Deserialize(responseMsg, this.logWriter, typeof(ProductRecord));
	}

	/// <summary>
	/// Accepts a certificate only when the name, chain and availability checks all pass; any
	/// SslPolicyErrors flag rejects it.
	/// </summary>
	private static bool ValidateServerCertificate(object sender, X509Certificate certificate, X509Chain chain, SslPolicyErrors sslPolicyErrors)
	{
		return sslPolicyErrors == SslPolicyErrors.None;
	}
	#endregion
}
