// The licence library's interfaces and enums, and the window's category look-up tables.

[System.Runtime.InteropServices.ComVisible(false)]
public interface IIdentifierProvider
{
	string GetIdentifier();

	string Title();
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum LicenceType
{
	Periodic, 
	Purchase, 
	Demo, 
	None
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum ServiceResult
{

	Okay, 

	/// <summary>
	/// The codes after this one count up from 4352, so ErrorCouldNotConnect is 4353 and
	/// ErrorProxyAuthenticationRequired is 4365. Inserting or reordering members shifts every later
	/// value.
	/// </summary>
	ErrorUnspecified = 4352,

	/// <summary>
	/// Members with the same name in ServiceResult and LicenceResult have different numbers, such
	/// as 4353 here and 4097 there, so a numeric cast between the two enums does not map name to
	/// name.
	/// </summary>
	ErrorCouldNotConnect,

	ErrorLocked,

	ErrorNotTSLicence,

	ErrorNotYetRegistered,

	ErrorTampered,

	ErrorNoSuchLicence,

	ErrorNoWmi,

	ErrorNotVirtualLicence,

	ErrorMachineChanged,

	ErrorNoClientsRemaining,

	ErrorWrongVersion,

	ErrorWrongProduct,

	ErrorProxyAuthenticationRequired
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum LicenceResult
{

	Okay, 

	/// <summary>
	/// The codes after this one count up from 4096, so ErrorProxyAuthenticationRequired is 4110.
	/// Only Okay is zero.
	/// </summary>
	ErrorUnspecified = 4096, 

	ErrorCouldNotConnect, 

	ErrorCouldNotReadLicence, 

	ErrorLicenceFilenameNullOrEmpty, 

	ErrorLocked, 

	ErrorNoClientsRemaining, 

	ErrorNotTSLicence, 

	ErrorWrongVersion, 

	ErrorTampered, 

	ErrorNoSuchLicence, 

	ErrorWrongProduct, 

	ErrorUnsupportedOS, 

	ErrorNoWmi, 

	ErrorNotVirtualLicence,

	ErrorProxyAuthenticationRequired,
}

[System.Runtime.InteropServices.ComVisible(false)]
public enum RegisterResult
{

	Okay, 

	/// <summary>
	/// The codes after this one count up from 4608, so ErrorProxyAuthenticationRequired is 4613.
	/// </summary>
	ErrorUnspecified = 4608, 

	ErrorCouldNotConnect, 

	ErrorNoSuchLicence, 

	ErrorNotYetRegistered, 

	ErrorTampered, 

	ErrorProxyAuthenticationRequired
}

[System.Runtime.InteropServices.ComVisible(false)]
public interface ILicenceService
{

	ServiceResult Activate(bool isInteractive);

	LicenceResult Validate(string filename);

	string GetMachineId();

	void SetCredentials(System.Net.NetworkCredential proxyServerCredential);
}

[System.Runtime.InteropServices.ComVisible(false)]
internal enum LicenceServiceStatus
{
    LrsOkay,
    /// <summary>
    /// Lock and limit codes count up from 1024, so LrsWrongProduct is 1027.
    /// </summary>
    LrsLocked = 1024, 
    LrsNoClientsRemaining, 
    LrsWrongVersion, 
    LrsWrongProduct, 
    /// <summary>
    /// Error codes count up from 5120, so LrsErrorNotVirtualLicence is 5124.
    /// </summary>
    LrsErrorUnspecified = 5120, 
    LrsErrorInvalidVersion, 
    LrsErrorLicenceTampered, 
    LrsErrorNotTSLicence, 
    LrsErrorNotVirtualLicence
}

[System.Runtime.InteropServices.ComVisible(false)]
[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
internal interface IWebTransport
{

	byte[] PostRequest(string url, string request, System.Collections.Specialized.NameValueCollection parameters, System.Net.NetworkCredential proxyServerCredential);
}

[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
[System.Runtime.InteropServices.ComVisible(false)]
internal interface ILicenceSettings
{

	string ProductKey { get; }

	string MachineId { get; }

	ProductRecord Token { get; }

	string LicenceData { get; }

	int? Count { get; }

	string HardwareId { get; }

	string MachineName { get; }

	bool IsVirtualMachine { get; }

	bool IsTerminalServer { get; }

	System.DateTime CurrentTime { get; }

	void SetToken(ProductRecord record);

	string LicenceId();

	void SetValue(string value);

	void SetCount(int? count);
}

[System.Runtime.InteropServices.ComVisible(false)]
[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
internal interface ILogWriter
{

	void Write(string format);

	void Write(string format, params object[] args);

	void WriteTrace(string format, params object[] args);

	void WriteError(string format, params object[] args);
}

[System.Runtime.InteropServices.ComVisible(false)]
[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
internal interface ILicenceServer
{

	void SetCredentials(System.Net.NetworkCredential proxyServerCredential);

	ProductRecord Register(string url, string productName, string licenceUserName, string licenceId, string publicKey, System.Version version, int licenceUsageLimit, string licenceType, bool shouldReallocate, bool allowOveruse);

	CALLEVAN.Licensing.LicenceClient._Private.Models.UnregisterStatus Unregister(ProductRecord record);

	void Disconnect();
}

public static class LicenceEvents
{
	public sealed class ActivatedArgs : System.EventArgs { }

	public sealed class ExpiredArgs : System.EventArgs { }

	public sealed class RevokedArgs : System.EventArgs { }
}

public interface ILicenceObserver
{

	bool IsActive();

	void Notify(LicenceEvents.ActivatedArgs activatedArgs);

	void Notify(LicenceEvents.ExpiredArgs expiredArgs);

	void Notify(LicenceEvents.RevokedArgs revokedArgs);
}

[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
[System.Runtime.InteropServices.ComVisible(false)]
internal interface ILicenceAuditLog
{

	/// <summary>
	/// The two result arguments are nullable, so a record can carry either kind of result or
	/// neither.
	/// </summary>
	void Record(bool success, string message, LicenceResult? licenceResult, ServiceResult? serviceResult, System.DateTime timestamp);
}

[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
[System.Runtime.InteropServices.ComVisible(false)]
internal interface ICredentialHolder
{

	System.Net.NetworkCredential Credentials();

	void Credentials(System.Net.NetworkCredential credential);
}

[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
[System.Runtime.InteropServices.ComVisible(false)]
internal interface IExpiryInfo
{

	System.DateTime ExpiryDate();
}

internal sealed class ResourceTables
{

	internal static System.Collections.Generic.Dictionary<string, int> NameIndexOne;

	internal static System.Collections.Generic.Dictionary<string, int> ShowCategoryIndex;

	internal static System.Collections.Generic.Dictionary<string, int> NameIndexThree;

	internal static System.Collections.Generic.Dictionary<string, int> ButtonLabelIndex;

	internal static System.Collections.Generic.Dictionary<string, int> GroupBackgroundIndex;

	internal static System.Collections.Generic.Dictionary<string, int> GroupColorIndex;

	internal static System.Collections.Generic.Dictionary<string, int> NameIndexSeven;

	internal static System.Collections.Generic.Dictionary<string, int> NameIndexEight;

	internal static System.Collections.Generic.Dictionary<string, int> NameIndexNine;
}

[System.Runtime.InteropServices.ComVisible(false)]
[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
internal sealed partial class NullLogger : ILogWriter
{

	public void WriteTrace(string a, params object[] b)
	{
		// The arguments are merged into the caller's format first, and that text is then passed as
		// an argument to the outer format. A format holding stray braces therefore throws
		// FormatException even when no arguments are given.
		System.Diagnostics.Trace.WriteLine(string.Format(StringTable.Get(1410795817), string.Format(a, b)));
	}
}

namespace CALLEVAN.Licensing.LicenceClient
{
	namespace _Private
	{
		namespace Models
		{

			[System.Runtime.InteropServices.ComVisible(false)]
			internal enum UnregisterStatus
			{

				UsOkay, 

				/// <summary>
				/// The codes after this one count up from 5376, so UsErrorNoSuchLicence is 5378.
				/// The base keeps these codes apart from the other result enums shown.
				/// </summary>
				UsErrorUnspecified = 5376, 

				UsErrorLicenceResponseTampered, 

				UsErrorNoSuchLicence
			}
		}
	}
}
