/*
 * Keeps a product's licence files in a per-version folder and derives a hardware identifier for
 * this machine. The constructor chooses the folder (per-user data in a remote session, shared
 * program data otherwise), creates it if missing, and fixes the three file paths that every later
 * read, write and delete uses. Reading the record, preferences or count returns null on a missing
 * or unreadable file, while the writes let exceptions through. Identifier and IdentificationPieces
 * are computed on first use and cached in fields. They come from WMI hardware values, or from the
 * user name in a remote session or VMware guest.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Management;
using System.Runtime.InteropServices;
using System.Security.AccessControl;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using Org.BouncyCastle.Crypto;
using Org.BouncyCastle.Crypto.Digests;

[EditorBrowsable(EditorBrowsableState.Never)]
[ComVisible(false)]
internal sealed class LicenceStorage : ILicenceSettings
{
	#region Fields

	private string staticInformationFile;
	private string preferencesFile;
	private string trialFile;
	private ILogWriter logWriter;

	private string _Identifier;
	private bool? _IsInVirtualMachine;
	private string[] identificationTokens;

	#endregion
	
	#region Constructors

	private LicenceStorage()
	{
		// Disallow instances with this constructor
	}

	/// <summary>
	/// The folder path is the data root, a fixed name, companyName, a folder formatted from the
	/// major and minor build numbers, then a per-user or shared name. So builds 2.1.0 and 2.1.5
	/// share files, while 2.2 gets its own folder.
	/// </summary>
	public LicenceStorage(ILogWriter a_logWriter, Version productBuild, string companyName)
	{
		string dllDirectory = null;
		string roamingDataFolder = null;
		string fileSystemUsername = null;
		this.logWriter = a_logWriter;
		// In a remote session each user gets a folder named after MachineId, which returns the
		// user name. Otherwise one shared folder under common application data is used.
		if (this.IsInRemoteSession)
		{
			fileSystemUsername = this.MachineId;
			roamingDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
		}
		else
		{
			fileSystemUsername = StringTable.Get(1410804562);
			roamingDataFolder =
				Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
		}

		dllDirectory = Path.Combine(roamingDataFolder, StringTable.Get(1410797332));
		dllDirectory = Path.Combine(dllDirectory, companyName); 
		dllDirectory = Path.Combine(
			dllDirectory,
			string.Format(
				StringTable.Get(1410797361),
				productBuild.Major,
				productBuild.Minor));
		dllDirectory = Path.Combine(dllDirectory, fileSystemUsername);
		this.logWriter.Write(
			"Checking to see if directory {0} exists",
			dllDirectory);
		if (!Directory.Exists(dllDirectory))
		{
			// On a Win32Windows platform with minor version 90, the folder is created without
			// access rules.
			if (Environment.OSVersion.Platform == PlatformID.Win32Windows && Environment.OSVersion.Version.Minor == 90)
			{
				Directory.CreateDirectory(dllDirectory);
			}
			else
			{
				try
				{
					// The new folder's security starts from the data root's access control. It
					// adds full control for the built-in Users group, inherited by subfolders and
					// files, and makes the current user the owner.
					DirectoryInfo usersProgramDataDir = new DirectoryInfo(roamingDataFolder);
					DirectorySecurity dirSecurity = usersProgramDataDir.GetAccessControl();
					SecurityIdentifier usersLocalGroup =
						new SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, null);
					FileSystemAccessRule usersLocalGroupFullControlRule =
						new FileSystemAccessRule(
							usersLocalGroup,
							FileSystemRights.FullControl,
							InheritanceFlags.ContainerInherit |
							InheritanceFlags.ObjectInherit,
							PropagationFlags.None,
							AccessControlType.Allow);
					dirSecurity.AddAccessRule(usersLocalGroupFullControlRule);

					dirSecurity.SetOwner(WindowsIdentity.GetCurrent().User);

					Directory.CreateDirectory(dllDirectory, dirSecurity);
				}
				catch (PlatformNotSupportedException)
				{
					// No access lists on this platform (Mono on Unix): the folder is made as above.
					Directory.CreateDirectory(dllDirectory);
				}
			}
		}

		this.staticInformationFile = Path.Combine(dllDirectory, StringTable.Get(1410797509));

		this.preferencesFile = Path.Combine(dllDirectory, StringTable.Get(1410797547));

		this.trialFile = Path.Combine(dllDirectory, StringTable.Get(1410797465));
	}
	#endregion

	#region Methods
	/// <summary>
	/// Deletes the preferences, record and count files alike, not only the count file. Missing
	/// files are skipped, but a delete that fails throws.
	/// </summary>
	public void ClearTrialFile()
	{
		string[] files =
			new[]
			{
				this.preferencesFile, this.staticInformationFile, this.trialFile
			};
		foreach (string file in files)
		{
			if (file != null && File.Exists(file))
			{
				File.Delete(file);
			}
		}
	}

    /// <summary>
    /// Each read calls GenerateIdentifierString, which only does work the first time.
    /// </summary>
    public string Identifier
    {
        get
        {
            this.GenerateIdentifierString();
            return this._Identifier;
        }
    }

    public string IdentificationPieces
    {
        get
        {
            this.GenerateIdentifierString();
            // On hardware, the fourth piece in this list is its MD5 hex string rather than the
            // original value.
            return String.Join(", ", this.identificationTokens);
        }
    }

    public bool IsVirtualMachine
	{
		get
		{
			// The result is computed once and cached. A WMI lookup that returns null counts as not
			// VMware, while a COM failure in GetPart throws AppException instead and nothing is
			// cached.
			if (!this._IsInVirtualMachine.HasValue)
			{
				string biosManufacturer = this.GetPart(
					StringTable.Get(1410797449),
					StringTable.Get(1410803143));
				string videoManufacturer = this.GetPart(
					StringTable.Get(1410797491),
					StringTable.Get(1410803271));

				// After ToLower, the BIOS value matches if it contains vmware anywhere, but the
				// video value only if it starts with it.
				this._IsInVirtualMachine =
					(biosManufacturer != null && biosManufacturer.ToLower().Contains("vmware")) ||
					(videoManufacturer != null && videoManufacturer.ToLower().StartsWith("vmware"));
			}
			return this._IsInVirtualMachine.Value;
		}
	}

	public bool IsInRemoteSession
	{
		get { return SessionHelper.IsRemoteSession(); }
	}

	public string ProductKey
	{
		get { return Environment.MachineName; }
	}

	public string MachineId
	{
		get { return Environment.UserName; }
	}

	public DateTime CurrentTime
	{
		get
		{
			return DateTime.Now;
		}
	}

	// ILicenceSettings under the names LicenceManager reads.
	ProductRecord ILicenceSettings.Token { get { return this.StaticInformation; } }
	/// <summary>
	/// Together with Token above, these explicit members map the interface names onto this class's
	/// properties. LicenceId yields null when no record can be read.
	/// </summary>
	string ILicenceSettings.LicenceData { get { return this.UserPreferencesRaw; } }
	int? ILicenceSettings.Count { get { return this.TrialCount; } }
	string ILicenceSettings.HardwareId { get { return this.Identifier; } }
	string ILicenceSettings.MachineName { get { return Environment.MachineName; } }
	bool ILicenceSettings.IsTerminalServer { get { return this.IsInRemoteSession; } }
	string ILicenceSettings.LicenceId() { return this.StaticInformation?.Title(); }

	public ProductRecord StaticInformation
	{
		get
		{
			// Returns null when the file is missing or Deserialize throws; the exception is logged
			// and not rethrown.
			ProductRecord information = null;
			try
			{
				if (File.Exists(this.staticInformationFile))
				{
					information =
						(ProductRecord)
						RecordBase.Deserialize(
							File.ReadAllText(this.staticInformationFile),
							this.logWriter,
							typeof(ProductRecord));
				}
				else
				{
					this.logWriter.WriteError("Could not locate static information file");
				}
			}
			catch (Exception ex)
			{
				this.logWriter.WriteTrace(
					StringTable.Get(1410795535),
					ex.Message);
				this.logWriter.Write(ex.StackTrace);
			}
			return information;
		}
	}

	/// <summary>
	/// Overwrites the record file with value.Serialize(); a null value or an I/O failure throws to
	/// the caller.
	/// </summary>
	public void SetToken(ProductRecord value)
	{
		File.WriteAllText(
			this.staticInformationFile,
			value.Serialize());
	}

	public string UserPreferencesRaw
	{
		get
		{
			string retVal = null;
			try
			{
				if (File.Exists(this.preferencesFile))
				{
					retVal = File.ReadAllText(this.preferencesFile);
				}
				else
				{
					this.logWriter.WriteError("Could not locate user preferences file");
				}
			}
			catch (Exception ex)
			{
				this.logWriter.WriteTrace(
					StringTable.Get(1410795535),
					ex.Message);
				this.logWriter.Write(ex.StackTrace);
			}
			return retVal;
		}
	}

	public void SetValue(string value)
	{
		File.WriteAllText(this.preferencesFile, value);
	}

	public int? TrialCount
	{
		get
		{
			int? trialCount = null;
			try
			{
				// A missing file gives null without logging. The count is the 4 bytes at offset
				// 100, read with BitConverter so the byte order matches SetCount. A file shorter
				// than 104 bytes throws inside the try and also gives null.
				if (File.Exists(this.trialFile))
				{
					byte[] trialBytes = File.ReadAllBytes(this.trialFile);
					trialCount = BitConverter.ToInt32(trialBytes, 100);
				}
			}
			catch (Exception ex)
			{
				this.logWriter.WriteTrace(
					StringTable.Get(1410795535),
					ex.Message);
				this.logWriter.Write(ex.StackTrace);
			}
			return trialCount;
		}
	}

	/// <summary>
	/// Writes 500 bytes of System.Random filler with the count's 4 bytes at offset 100, where
	/// TrialCount reads them back. value must hold a number; a null value throws
	/// InvalidOperationException before the file is touched.
	/// </summary>
	public void SetCount(int? value)
	{
		Random randomizer = new Random();
		byte[] trashBytes = new byte[500];
		randomizer.NextBytes(trashBytes);

		BitConverter.GetBytes(value.Value).CopyTo(trashBytes, 100);

		// File.Create truncates any existing file, so each write replaces all 500 bytes.
		using (FileStream fs = File.Create(this.trialFile))
		{
			fs.Write(trashBytes, 0, 500);
		}
	}

	#region Private methods

    /// <summary>
    /// Once _Identifier is set, later calls return at once. In a remote session or VMware guest the
    /// identifier is just MachineId, which returns the user name, and that value is also the only
    /// piece.
    /// </summary>
    private void GenerateIdentifierString()
    {
        if (this._Identifier == null)
        {
            if (this.IsInRemoteSession || this.IsVirtualMachine)
            {
                this._Identifier = this.MachineId;
                this.identificationTokens = new string[] { this._Identifier };
            }
        }

        if (this._Identifier == null)
        {
            // Otherwise six pieces are gathered: five WMI property values, each the first after
            // sorting as GetPart returns it, and the processor count in invariant digits.
            int numProcessors = Environment.ProcessorCount;
            IDigest hasher = new Sha512Digest();
            byte[] hash = new byte[hasher.GetDigestSize()];
            this.identificationTokens = new[]
            {
                this.GetPart(StringTable.Get(1410795762), StringTable.Get(1410795676)),
                this.GetPart(StringTable.Get(1410797491), StringTable.Get(1410803271)),
                this.GetPart(StringTable.Get(1410797449), StringTable.Get(1410803271)),
                this.GetPart(StringTable.Get(1410795658), StringTable.Get(1410803271)),
                this.GetPart(StringTable.Get(1410795694), StringTable.Get(1410803492)),
                numProcessors.ToString(CultureInfo.InvariantCulture)
            };

            // The identifier is SHA-512 over the ASCII concatenation of the pieces with no
            // separator. Nulls from failed lookups add nothing, and neighbouring values can run
            // together.
            byte[] bytes = Encoding.ASCII.GetBytes(String.Join(String.Empty, this.identificationTokens));
            hasher.BlockUpdate(bytes, 0, bytes.Length);
            hasher.DoFinal(hash, 0);

            // The fourth piece is replaced by its MD5 hex only after hashing, so this changes the
            // IdentificationPieces output but not the identifier.
            this.identificationTokens[3] = this.GetMD5Hash(this.identificationTokens[3]);

            // The 64-byte digest becomes 88 Base64 characters. Replacing '+' with '-' leaves any
            // '/' and the '=' padding unchanged.
            this._Identifier = Convert.ToBase64String(hash, Base64FormattingOptions.None).Replace("+", "-");
        }
    }

    /// <summary>
    /// Returns the lowercase two-digit hex of each MD5 byte, 32 characters in all; null input is
    /// hashed as an empty string.
    /// </summary>
    private string GetMD5Hash(string input)
    {
        byte[] digest = Encoding.ASCII.GetBytes(input ?? String.Empty);
        MD5 hasher = new MD5CryptoServiceProvider();
        byte[] hash = hasher.ComputeHash(digest);
        StringBuilder hashStringBuilder = new StringBuilder();
        foreach (byte hashByte in hash)
        {
            hashStringBuilder.Append(hashByte.ToString("x2"));
        }
        return hashStringBuilder.ToString();
    }

	/// <summary>
	/// Reads one property from every instance of a WMI class and returns the value that sorts
	/// first, so the result does not depend on enumeration order. No instances, or an instance
	/// whose property is null, ends in the general catch and returns null after logging. COM errors
	/// are rethrown wrapped in AppException.
	/// </summary>
	private string GetPart(string classKey, string l_propKey)
	{
		string retVal = null;
		try
		{
			List<string> propertyValues = new List<string>();
			ManagementClass classMgmt = new ManagementClass(classKey);
			ManagementObjectCollection classInstances = classMgmt.GetInstances();
			foreach (ManagementObject classInstance in classInstances)
			{
				propertyValues.Add(classInstance[l_propKey].ToString());
			}
			propertyValues.Sort();
			retVal = propertyValues[0];
		}
		catch (COMException ex)
		{
			throw new AppException(ex);
		}
		catch (Exception ex)
		{
			this.logWriter.WriteTrace(
				"Some part of fetching the {0} from {1} failed: {2}",
				l_propKey,
				classKey,
				ex.Message);
			this.logWriter.Write(ex.StackTrace);
		}
		return retVal;
	}
	#endregion
	#endregion
}
