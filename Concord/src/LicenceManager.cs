/*
 * Manages the licence of the calling assembly. Persisted settings hold the licence text, a
 * deserialised token and an optional usage count, and a server client registers and unregisters
 * licences. Both constructors run Init, which bumps the stored count and creates the storage and
 * the server client that every other member relies on. Validate reads a licence file and Activate
 * rechecks the stored licence. Both can call InitialiseLicenceChecker, which either loads a
 * pre-signed token from the XML or registers with the server, and both then map the token's Rank()
 * status onto their own result enum. Deactivate unregisters, and the read-only properties
 * deserialise the stored licence again on every read.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Runtime.InteropServices;
using System.Xml;
using CALLEVAN.Licensing.LicenceClient._Private.Models;

[ComVisible(false)]
public sealed class LicenceManager : ILicenceService
{
    /// <summary>
    /// This number is sent to the server on registration, and Validate compares it with an active
    /// licence's Priority().
    /// </summary>
    private const int ProductId = 42;

    /// <summary>
    /// Init sets this to a NullLogger, and the storage and the server client are given the same
    /// instance.
    /// </summary>
    private ILogWriter logger;
    private ILicenceServer server;
    private ILicenceSettings settings;
    /// <summary>
    /// This stays null until Activate reaches the LrsOkay branch of its status switch.
    /// </summary>
    private LicenseList registrationDates;
    private Version callingAssemblyVersion;
    /// <summary>
    /// Init leaves this false, and only a server registration in InitialiseLicenceChecker sets it
    /// to true. It decides whether Activate takes each item's days-left from Width() or computes
    /// them from Timestamp().
    /// </summary>
    private bool remainingDaysFromServer;
    /// <summary>
    /// This is set after a server Register or Unregister call, or when a web call came back with an
    /// HTTP error status.
    /// </summary>
    private bool serverContacted;

    public LicenceManager()
    {
        // GetCallingAssembly returns the assembly whose code called this constructor, so its
        // version and name are the key for the licence storage.
        var callingAssemblyName = System.Reflection.Assembly.GetCallingAssembly().GetName();

        this.Init(callingAssemblyName.Version, callingAssemblyName.Name);
    }

    public LicenceManager(Version assemblyVersion, string callingAssemblyName)
    {
        this.Init(assemblyVersion, callingAssemblyName);
    }

    public void SetCredentials(NetworkCredential credentials)
    {
        this.server.SetCredentials(credentials);
    }

    /// <summary>
    /// Returns null when there are no settings, or when the storage holds no count.
    /// </summary>
    public int? UsageCount
    {
        get
        {
            int? result = null;

            if (this.settings != null)
            {
                result = this.settings.Count;
            }

            return result;
        }
    }

    /// <summary>
    /// Order matters here: the logger must exist before the storage and the server client, which
    /// both receive it. The count is incremented only when one already exists. For example, a
    /// stored 4 becomes 5, while a missing count stays missing, which Activate treats as tampering
    /// for locked tokens.
    /// </summary>
    private void Init(Version assemblyVersion, string callingAssemblyName)
    {
        this.callingAssemblyVersion = assemblyVersion;
        this.logger = new NullLogger();
        this.settings = new LicenceStorage(this.logger, assemblyVersion, callingAssemblyName);

        var count = this.settings.Count;

        if (count.HasValue)
        {
            this.settings.SetCount(count + 1);
        }

        this.InformOfDocVersion(this.callingAssemblyVersion);

        this.server = new LicenceServerClient(this.logger, StringTable.Get(1410795318));

        if (DebugFlags.IsDebugMode)
        {
            this.logger.WriteError(StringTable.Get(1410795475));
            this.server.Disconnect();
        }

        // This is process-wide: it stops HttpWebRequest from sending an "Expect: 100-continue"
        // header and waiting before it posts a body.
        ServicePointManager.Expect100Continue = false;
    }

    public bool IsRegistered
    {
        get
        {
            var token = this.settings.Token;

            // The licence counts as registered only when a token has been stored and its Rank()
            // status is 0.
            return token != null && token.Rank() == 0;
        }
    }

    // The window's calls under their obfuscated names: registered, and the usage count.
    public bool __n2c6714a2e8f9e8af0bda6093()
    {
        return this.IsRegistered;
    }

    public int? __n392dc97803565256c5dc08f5()
    {
        return this.UsageCount;
    }

    /// <summary>
    /// Activate builds this list, and it is empty after Activate detects a changed machine.
    /// </summary>
    public LicenseList RegistrationDates
    {
        get
        {
            return this.registrationDates;
        }
    }

    /// <summary>
    /// The stored licence is deserialised on every read, and this returns its Publisher() value, or
    /// null when no licence data is stored.
    /// </summary>
    public string ProductName
    {
        get
        {
            string result = null;

            if (this.settings.LicenceData != null)
            {
                var deserialised = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));
                result = deserialised.Publisher();
            }

            return result;
        }
    }

    /// <summary>
    /// This deserialises on every read and returns the record's Author() value, or null when no
    /// licence data is stored.
    /// </summary>
    public string ProductID
    {
        get
        {
            string result = null;

            if (this.settings.LicenceData != null)
            {
                var deserialised = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));
                result = deserialised.Author();
            }

            return result;
        }
    }

    /// <summary>
    /// This deserialises on every call and returns the record's Name() value, or null when no
    /// licence data is stored.
    /// </summary>
    public string GetMachineId()
    {
        string result = null;

        if (this.settings.LicenceData != null)
        {
            var deserialised = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));
            result = deserialised.Name();
        }

        return result;
    }

    /// <summary>
    /// This deserialises on every read and returns the record's AppVersion(), or null when no
    /// licence data is stored.
    /// </summary>
    public Version Version
    {
        get
        {
            Version result = null;

            if (this.settings.LicenceData != null)
            {
                var deserialised = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));
                result = deserialised.AppVersion();
            }

            return result;
        }
    }

    public bool ServerContacted
    {
        get
        {
            return this.serverContacted;
        }
    }

    /// <summary>
    /// The result starts as ErrorUnspecified and doubles as a marker. The network catch blocks set
    /// a specific error, and the status switch below replaces the result only while it is still
    /// ErrorUnspecified. For example, a DNS failure gives ErrorCouldNotConnect, and an LrsOkay
    /// token then keeps that result but still rebuilds the registration dates.
    /// </summary>
    public ServiceResult Activate(bool force)
    {
        ServiceResult result = ServiceResult.ErrorUnspecified;

        try
        {
            if (this.settings.Token == null)
            {
                result = ServiceResult.ErrorNotYetRegistered;
            }
            else if (this.settings.Token.IsLocked() && !this.settings.Count.HasValue)
            {
                result = ServiceResult.ErrorTampered;
            }
            else
            {
                var deserialised = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));

                // This is the number of whole days since the token's ReleaseDate(). For example,
                // 10 days 6 hours gives 10, and if Quantity() is 10 on an enabled token, the
                // licence is beyond its grace period.
                var now = (this.settings.CurrentTime - this.settings.Token.ReleaseDate()).Days;
                var beyondGracePeriod = this.settings.Token.IsEnabled() && (now >= this.settings.Token.Quantity());
                // Count is nullable, so a missing count makes this comparison false. With a stored
                // count of 7 and a Level() of 7, a locked token counts as nearing expiry.
                var temporaryNearingExpiry = this.settings.Token.IsLocked() && (this.settings.Count >= this.settings.Token.Level());

                try
                {
                    // Only licences whose IsActive() is false are re-registered, and only when
                    // forced or when one of the two thresholds above is reached. Otherwise the
                    // stored token is checked as it is.
                    if (!deserialised.IsActive())
                    {
                        if (force || beyondGracePeriod || temporaryNearingExpiry)
                        {
                            this.InitialiseLicenceChecker(this.settings.LicenceData, this.callingAssemblyVersion);
                        }
                    }
                }
                catch (System.Net.WebException wvb)
                {   // network and e.g. dns exceptions
                    this.logger.WriteTrace(StringTable.Get(1410795405), wvb.Message, wvb.InnerException);

                    // ProtocolError means the server answered with an HTTP error status, so its
                    // body is logged. A 407 maps to proxy authentication required, any other
                    // status maps to no such licence, and both count as having contacted the
                    // server.
                    if (wvb.Status == WebExceptionStatus.ProtocolError)
                    {
                        var response = wvb.Response as System.Net.HttpWebResponse;

                        if (response != null)
                        {
                            using (var rdr = new System.IO.StreamReader(response.GetResponseStream()))
                            {
                                this.logger.WriteTrace(StringTable.Get(1410793555), rdr.ReadToEnd());
                            }
                        }
                        if (response != null && (response.StatusCode == HttpStatusCode.ProxyAuthenticationRequired))
                        {
                            result = ServiceResult.ErrorProxyAuthenticationRequired;
                        }
                        else
                        {
                            result = ServiceResult.ErrorNoSuchLicence;
                        }

                        this.serverContacted = true;
                    }
                    else
                    {
                        // Any other web failure, such as a name lookup failure or a timeout, means
                        // the server was not reached.
                        result = ServiceResult.ErrorCouldNotConnect;
                    }
                }
                catch (System.Net.Sockets.SocketException sock)
                {
                    this.logger.WriteTrace(StringTable.Get(1410793599), sock.Message);
                    result = ServiceResult.ErrorCouldNotConnect;
                }

                // The signature is checked on whichever token is stored now, which may have just
                // been replaced by the re-registration above.
                if (this.settings.Token.VerifySignature())
                {
                    switch ((LicenceServiceStatus)this.settings.Token.Rank())
                    {
                        case LicenceServiceStatus.LrsOkay:
                            // A non-active licence whose Description() differs from the current
                            // HardwareId is treated as moved to another machine, so the
                            // registration list is cleared.
                            if (!deserialised.IsActive() && this.settings.Token.Description() != this.settings.HardwareId)
                            {
                                this.registrationDates = new LicenseList(new List<IIdentifierProvider>());
                                result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorMachineChanged) : (result);
                                break;
                            }

                            var registrationDates = new List<IIdentifierProvider>();

                            foreach (ItemRecord inf in this.settings.Token.Items())
                            {
                                int numberOfDays;

                                // After a server registration, Width() already holds the days
                                // left.
                                if (this.remainingDaysFromServer)
                                    numberOfDays = inf.Width();
                                else
                                    numberOfDays = (inf.Timestamp() - this.settings.CurrentTime.ToUniversalTime()).Days + 1;

                                // Height() is cast directly to LicenceType.
                                registrationDates.Add(new LicenseRecord(inf.Caption(), numberOfDays, (LicenceType)inf.Height(), inf.Timestamp(), inf.Code(), inf.IsVisible()));
                            }

                            this.registrationDates = new LicenseList(registrationDates);
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.Okay) : (result);
                            break;

                        case LicenceServiceStatus.LrsErrorLicenceTampered:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorTampered) : (result);
                            break;

                        case LicenceServiceStatus.LrsLocked:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorLocked) : (result);
                            break;

                        case LicenceServiceStatus.LrsNoClientsRemaining:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorNoClientsRemaining) : (result);
                            break;

                        case LicenceServiceStatus.LrsWrongVersion:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorWrongVersion) : (result);
                            break;

                        case LicenceServiceStatus.LrsWrongProduct:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorWrongProduct) : (result);
                            break;

                        case LicenceServiceStatus.LrsErrorNotTSLicence:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorNotTSLicence) : (result);
                            break;

                        case LicenceServiceStatus.LrsErrorNotVirtualLicence:
                            result = (result == ServiceResult.ErrorUnspecified) ? (ServiceResult.ErrorNotVirtualLicence) : (result);
                            break;

                        // An unknown status sets ErrorUnspecified unconditionally, replacing any
                        // network error set earlier.
                        default:
                            result = ServiceResult.ErrorUnspecified;
                            break;
                    }
                }
                else
                {
                    // A failed signature check gives ErrorTampered, even when a network error was
                    // recorded earlier.
                    result = ServiceResult.ErrorTampered;
                }
            }
        }
        catch (XmlException ez)
        {
            // Malformed stored or returned licence XML is reported as tampering.
            this.logger.WriteTrace(StringTable.Get(1410793479), ez.Message);
            result = ServiceResult.ErrorTampered;
        }
        catch (AppException ey)
        {
            this.logger.WriteTrace(StringTable.Get(1410793681), ey.Message);
            // An AppException is reported as ErrorNoWmi.
            result = ServiceResult.ErrorNoWmi;
        }
        catch (Exception wtf)
        {    // this shouldn't happen - it indicates something has broken
            // Any other failure is logged with its stack trace and leaves the result unspecified.
            this.logger.WriteTrace(StringTable.Get(1410793699), wtf.Message);
            this.logger.Write(wtf.StackTrace);
            result = ServiceResult.ErrorUnspecified;
        }

        // Every path through Activate, including every failure, logs the final result here.
        this.logger.WriteError(StringTable.Get(1410793649), result);
        return result;
    }

    public LicenceResult Validate(string path)
    {
        var result = LicenceResult.ErrorUnspecified;

        // Win32Windows platforms with minor version 0 or 10 are rejected before the file is
        // touched.
        if (System.Environment.OSVersion.Platform == PlatformID.Win32Windows && (System.Environment.OSVersion.Version.Minor == 0 || System.Environment.OSVersion.Version.Minor == 10))
            result = LicenceResult.ErrorUnsupportedOS;
        else
        {
            if (String.IsNullOrEmpty(path))
            {
                result = LicenceResult.ErrorLicenceFilenameNullOrEmpty;
            }
            else
            {
                try
                {
                    // The whole file is read as text. InitialiseLicenceChecker then stores either
                    // the token embedded in the file or the token returned by the server, and the
                    // checks below read that stored token.
                    this.InitialiseLicenceChecker(System.IO.File.ReadAllText(path), this.callingAssemblyVersion);
                    if (this.settings.Token.VerifySignature())
                    {
                        var exitValue = (LicenceServiceStatus)this.settings.Token.Rank();
                        switch (exitValue)
                        {
                            case LicenceServiceStatus.LrsOkay:
                                {
                                    var validationInformation = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));

                                    // These version and product checks apply only to active
                                    // licences. For example, a calling assembly at 2.1 with a
                                    // licence AppVersion() of 2.0 gives ErrorWrongVersion.
                                    if (validationInformation.IsActive() && this.callingAssemblyVersion > validationInformation.AppVersion())
                                    {
                                        result = LicenceResult.ErrorWrongVersion;
                                    }
                                    else if (validationInformation.IsActive() && ProductId != validationInformation.Priority())
                                    {
                                        result = LicenceResult.ErrorWrongProduct;
                                    }
                                    else
                                    {
                                        // A successful validation resets the usage count to 0,
                                        // which also creates a count when none existed.
                                        this.settings.SetCount(0);
                                        result = LicenceResult.Okay;
                                    }
                                    break;
                                }
                            case LicenceServiceStatus.LrsNoClientsRemaining:
                                result = LicenceResult.ErrorNoClientsRemaining;
                                break;
                            case LicenceServiceStatus.LrsLocked:
                                result = LicenceResult.ErrorLocked;
                                break;
                            case LicenceServiceStatus.LrsErrorLicenceTampered:
                                result = LicenceResult.ErrorTampered;
                                break;
                            case LicenceServiceStatus.LrsWrongVersion:
                                result = LicenceResult.ErrorWrongVersion;
                                break;
                            case LicenceServiceStatus.LrsWrongProduct:
                                result = LicenceResult.ErrorWrongProduct;
                                break;

                            case LicenceServiceStatus.LrsErrorNotTSLicence:
                                result = LicenceResult.ErrorNotTSLicence;
                                break;

                            case LicenceServiceStatus.LrsErrorNotVirtualLicence:
                                result = LicenceResult.ErrorNotVirtualLicence;
                                break;

                            default:
                                this.logger.WriteTrace(StringTable.Get(1410793803), (LicenceServiceStatus)this.settings.Token.Rank());
                                result = LicenceResult.ErrorUnspecified;
                                break;
                        }
                    }
                    else
                    {
                        result = LicenceResult.ErrorTampered;
                    }
                }
                catch (System.IO.IOException fdp)
                {
                    this.logger.WriteTrace(StringTable.Get(1410793739), fdp.Message);
                    result = LicenceResult.ErrorCouldNotReadLicence;
                }
                catch (System.Net.Sockets.SocketException sock)
                {
                    this.logger.WriteTrace(StringTable.Get(1410793934), sock.Message);
                    result = LicenceResult.ErrorCouldNotConnect;

                }
                catch (System.Net.WebException wvb)
                {   // network and e.g. dns exceptions
                    this.logger.WriteTrace(StringTable.Get(1410793875), wvb.Message, wvb.InnerException);

                    // HTTP error responses are handled as in Activate: the body is logged, and 407
                    // maps to proxy authentication required while anything else maps to no such
                    // licence.
                    if (wvb.Status == WebExceptionStatus.ProtocolError)
                    {
                        var response = wvb.Response as System.Net.HttpWebResponse;

                        if (response != null)
                        {
                            using (var rdr = new System.IO.StreamReader(response.GetResponseStream()))
                            {
                                this.logger.WriteTrace(StringTable.Get(1410793555), rdr.ReadToEnd());
                            }
                        }
                        if (response != null && (response.StatusCode == HttpStatusCode.ProxyAuthenticationRequired))
                        {
                            result = LicenceResult.ErrorProxyAuthenticationRequired;
                        }
                        else
                        {
                            result = LicenceResult.ErrorNoSuchLicence;
                        }

                        this.serverContacted = true;
                    }
                    else
                    {
                        result = LicenceResult.ErrorCouldNotConnect;
                    }
                }
                catch (System.Xml.XmlException xml)
                {
                    this.logger.WriteTrace(StringTable.Get(1410794073), xml.Message);
                    // A licence file that is not valid XML, or whose returned token fails to
                    // parse, is reported as tampered.
                    result = LicenceResult.ErrorTampered;
                }
                catch (AppException wmix)
                {
                    this.logger.WriteTrace(StringTable.Get(1410793681), wmix.Message);
                    result = LicenceResult.ErrorNoWmi;
                }
                catch (Exception e)
                {
                    this.logger.WriteTrace(StringTable.Get(1410794080), e.Message);
                    this.logger.Write(e.StackTrace);
                    result = LicenceResult.ErrorUnspecified;
                }
            }
        }

        // Every path through Validate logs its final result here.
        this.logger.WriteError(StringTable.Get(1410794027), result);
        return result;
    }

    /// <summary>
    /// The server is called only for licences whose IsActive() is false. Active licences report
    /// Okay without any network call. Stored settings are not cleared here.
    /// </summary>
    public RegisterResult Deactivate()
    {
        var result = RegisterResult.ErrorUnspecified;
        PackageRecord deserialised = null;
        HttpWebResponse response = null;

        try
        {
            if (this.settings.Token != null)
            {
                var unregistrationResult = UnregisterStatus.UsOkay;

                deserialised = (PackageRecord)RecordBase.Deserialize(this.settings.LicenceData, this.logger, typeof(PackageRecord));

                if (!deserialised.IsActive())
                {
                    unregistrationResult = this.server.Unregister(this.settings.Token);
                    this.serverContacted = true;
                }

                var enumResult = unregistrationResult;

                switch (enumResult)
                {
                    case UnregisterStatus.UsOkay:
                        result = RegisterResult.Okay;
                        break;

                    case UnregisterStatus.UsErrorLicenceResponseTampered:
                        result = RegisterResult.ErrorTampered;
                        break;

                    case UnregisterStatus.UsErrorNoSuchLicence:
                        result = RegisterResult.ErrorNoSuchLicence;
                        break;

                    case UnregisterStatus.UsErrorUnspecified:
                        result = RegisterResult.ErrorUnspecified;
                        break;

                    // Any other UnregisterStatus leaves the result at ErrorUnspecified.
                    default:
                        break;
                }
            }
            else
            {
                result = RegisterResult.ErrorNotYetRegistered;
            }
        }
        catch (System.Net.Sockets.SocketException sockX)
        {
            this.logger.WriteTrace(StringTable.Get(1410794178), sockX.Message);
            result = RegisterResult.ErrorCouldNotConnect;
        }
        catch (System.Net.WebException webX)
        {    // network and e.g. dns exceptions

            this.logger.WriteTrace(StringTable.Get(1410794178), webX.Message);

            // Unlike Activate and Validate, this path ignores the web exception status: only a 407
            // response is reported separately, and serverContacted is not set.
            response = webX.Response as HttpWebResponse;
            if (response != null && (response.StatusCode == HttpStatusCode.ProxyAuthenticationRequired))
            {
                result = RegisterResult.ErrorProxyAuthenticationRequired;
            }
            else
            {
                result = RegisterResult.ErrorCouldNotConnect;
            }
        }
        catch (System.Exception e)
        {    // some other weird shit
            this.logger.WriteTrace(StringTable.Get(1410794178), e.Message);
            this.logger.Write(e.StackTrace);
            result = RegisterResult.ErrorUnspecified;
        }

        this.logger.WriteError(StringTable.Get(1410794123), result);
        return result;
    }

    /// <summary>
    /// This is called once from Init and logs the calling assembly's version.
    /// </summary>
    private void InformOfDocVersion(Version version)
    {
        this.logger.WriteError(StringTable.Get(1410794144), version);
    }

    /// <summary>
    /// The licence XML carries a flag node that is parsed with bool.Parse, so its text must read
    /// true or false. When the flag is true, the signed token and its companion element are taken
    /// from the XML and stored, with no server call and no count reset. When it is false, the
    /// encoded data, machine details, assembly version and ProductId are sent to the server. The
    /// returned token then replaces the stored one, the count is reset to 0, the full licence text
    /// is stored, and days-left values come from the server.
    /// </summary>
    private void InitialiseLicenceChecker(string licenceData, Version callingAssemblyVersion)
    {
        string encodedLicenceData;
        bool valid;
        string S1;
        string SK;

        ProductRecord datum = null;

        var xml = new System.Xml.XmlDocument();
        // A null resolver stops LoadXml from fetching any external DTD or entity referenced by the
        // licence text.
        xml.XmlResolver = null;

        xml.LoadXml(licenceData);

        // SelectSingleNode returns null for a missing node, so reading InnerText or OuterXml
        // throws, and the callers' catch-all blocks report that as unspecified.
        encodedLicenceData = xml.SelectSingleNode(string.Format(StringTable.Get(1410794306), StringTable.Get(1410794358))).InnerText;
        valid = bool.Parse(xml.SelectSingleNode(string.Format(StringTable.Get(1410794306), StringTable.Get(1410794339))).InnerText);

        if (valid)
        {
            S1 = xml.SelectSingleNode(string.Format(StringTable.Get(1410794306), StringTable.Get(1410794257))).OuterXml;
            SK = xml.SelectSingleNode(string.Format(StringTable.Get(1410794306), StringTable.Get(1410794242))).OuterXml;

            this.settings.SetToken((ProductRecord)RecordBase.Deserialize(SK, this.logger, typeof(ProductRecord)));
            this.settings.SetValue(S1);
        }
        else
        {
            // A new four-part Version is built from the calling assembly's version, so the server
            // receives a separate instance.
            datum = this.server.Register(encodedLicenceData, this.settings.HardwareId, this.settings.MachineName, this.settings.MachineId, this.settings.ProductKey, new Version(callingAssemblyVersion.Major, callingAssemblyVersion.Minor, callingAssemblyVersion.Build, callingAssemblyVersion.Revision), ProductId, licenceData, this.settings.IsVirtualMachine, this.settings.IsTerminalServer);
            this.serverContacted = true;

            this.settings.SetCount(0);
            this.settings.SetToken(datum);
            this.settings.SetValue(licenceData);
            this.remainingDaysFromServer = true;
        }
    }
}
