using System;

public sealed class ConfigHost
{
	public ConfigHost()
	{
	}

	// Each character as its eight-bit binary code, e.g. "AB" gives "0100000101000010".
	public static string StringToBinary(string text)
	{
		System.Text.StringBuilder binary = new System.Text.StringBuilder();
		foreach (char character in text)
		{
			binary.Append(System.Convert.ToString(character, 2).PadLeft(8, '0'));
		}
		return binary.ToString();
	}
}
internal sealed class Counters
{
	public static int ProcessedCount;

	public static int FailedCount;

	static Counters()
	{
	}

	public Counters()
	{
	}
}
public sealed class ScanOptions
{
	private int number1;

	private int number2;

	private string text1 = string.Empty;

	private string text2 = string.Empty;

	private string text3 = string.Empty;

	private string text4 = string.Empty;

	private string text5 = string.Empty;

	private string text6 = string.Empty;

	private string text7 = string.Empty;

	private string text8 = string.Empty;

	private string text9 = string.Empty;

	private bool flag1;

	private bool flag2;

	private bool flag3;

	private bool flag4;

	private bool flag5;

	private bool flag6;

	private bool flag7;

	private bool flag8;

	private bool flag9;

	private bool flag10;

	private bool flag11;

	private bool flag12;

	private bool flag13;

	private bool flag14;

	private bool flag15;

	private bool flag16;

	private bool flag17;

	private bool flag18;

	private System.Collections.Generic.List<string> list1 = new System.Collections.Generic.List<string>();

	private System.Collections.Generic.List<string> list2 = new System.Collections.Generic.List<string>();

	private System.Collections.Generic.List<string> list3 = new System.Collections.Generic.List<string>();

	private bool flag19;

	public ScanOptions()
	{
	}
}
public sealed class ProductRecord2
{
	private int number1;

	private int number2;

	private string text1 = string.Empty;

	private string text2 = string.Empty;

	private string text3 = string.Empty;

	private string text4 = string.Empty;

	private string text5 = string.Empty;

	private string text6 = string.Empty;

	private string text7 = string.Empty;

	private string text8 = string.Empty;

	private string text9 = string.Empty;

	private string text10 = string.Empty;

	private string text11 = string.Empty;

	private string text12 = string.Empty;

	private string text13 = string.Empty;

	private string text14 = string.Empty;

	private string text15 = string.Empty;

	private string text16 = string.Empty;

	private string text17 = string.Empty;

	private string text18 = string.Empty;

	private string text19 = string.Empty;

	private string text20 = string.Empty;

	private string text21 = string.Empty;

	private string text22 = string.Empty;

	private string text23 = string.Empty;

	private string text24 = string.Empty;

	private string text25 = string.Empty;

	private string text26 = string.Empty;

	private string text27 = string.Empty;

	private string text28 = string.Empty;

	private string text29 = string.Empty;

	private string text30 = string.Empty;

	public ProductRecord2()
	{
	}
}
[System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0")]
[System.Diagnostics.DebuggerNonUserCode]
internal sealed class ResourceStrings
{
	private static System.Resources.ResourceManager resourceManager;

	private static System.Globalization.CultureInfo resourceCulture;

	internal ResourceStrings()
	{
	}
}
internal sealed class AppLauncher
{
	public AppLauncher()
	{
	}
}
public sealed class LicenseInfo
{
	private bool flag1;

	private bool flag2;

	private string text1 = string.Empty;

	private string text2 = string.Empty;

	private string text3 = string.Empty;

	private string text4 = string.Empty;

	private string text5 = string.Empty;

	public LicenseInfo()
	{
	}
}
internal sealed class FileHelpers
{
	public FileHelpers()
	{
	}

	public static string GetDirectory(string path)
	{
		string result;
		try
		{
			result = path.Substring(0, path.LastIndexOf('\\'));
		}
		catch
		{
			result = string.Empty;
		}
		return result;
	}

	public static string GetFileName(string path)
	{
		string fileName = string.Empty;
		try
		{
			fileName = System.IO.Path.GetFileName(path);
		}
		catch (System.NullReferenceException)
		{
			fileName = StringTable.mn(1410805169);
		}
		return fileName;
	}

	public static string GetFileDescription(string path)
	{
		string fileName = string.Empty;
		string description = string.Empty;
		try
		{
			System.Diagnostics.FileVersionInfo versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(path);
			description = versionInfo.FileDescription.ToString();
		}
		catch (System.Exception)
		{
			description = StringTable.mn(1410805169);
		}
		if (description == StringTable.mn(1410805169) || description == string.Empty || description.Length == 1)
		{
			try
			{
				fileName = System.IO.Path.GetFileNameWithoutExtension(path);
				description = TextHelpers.Capitalize(fileName);
			}
			catch (System.Exception)
			{
				description = StringTable.mn(1410805169);
			}
		}
		return description;
	}

	public static string GetFileVersion(string path)
	{
		string result = string.Empty;
		try
		{
			System.Diagnostics.FileVersionInfo versionInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(path);
			result = versionInfo.FileVersion.ToString();
		}
		catch (System.Exception)
		{
			result = StringTable.mn(1410805169);
		}
		return result;
	}

	public static string GetCodeDescription(string code)
	{
		string result = StringTable.mn(1410794621);
		if (code != null)
		{
			if (code == StringTable.mn(1410807644))
			{
				result = StringTable.mn(1410794569);
			}
			else if (code == StringTable.mn(1410804677))
			{
				result = StringTable.mn(1410794621);
			}
			else if (code == StringTable.mn(1410809487))
			{
				result = StringTable.mn(1410794611);
			}
			else if (code == StringTable.mn(1410809709))
			{
				result = StringTable.mn(1410794507);
			}
			else if (code == StringTable.mn(1410809812))
			{
				result = StringTable.mn(1410794533);
			}
			else if (code == StringTable.mn(1410809842))
			{
				result = StringTable.mn(1410794706);
			}
			else if (code == StringTable.mn(1410809800))
			{
				result = StringTable.mn(1410794730);
			}
			else if (code == StringTable.mn(1410807834))
			{
				result = StringTable.mn(1410794654);
			}
			else if (code == StringTable.mn(1410807892))
			{
				result = StringTable.mn(1410794672);
			}
			else if (code == StringTable.mn(1410805929))
			{
				result = StringTable.mn(1410794875);
			}
			else if (code == StringTable.mn(1410802755))
			{
				result = StringTable.mn(1410794863);
			}
			else if (code == StringTable.mn(1410794587))
			{
				result = StringTable.mn(1410794801);
			}
			else if (code == StringTable.mn(1410808154))
			{
				result = StringTable.mn(1410794621);
			}
		}
		return result;
	}

	public static string GetCategoryName(string value)
	{
		string result = string.Empty;
		string text;
		if ((text = value.ToUpper()) != null)
		{
			if (text == StringTable.mn(1410794954) || text == StringTable.mn(1410795007) || text == StringTable.mn(1410794996) || text == StringTable.mn(1410794985) || text == StringTable.mn(1410794911) || text == StringTable.mn(1410794900))
			{
				result = StringTable.mn(1410807834);
				return result;
			}
			if (text == StringTable.mn(1410794889) || text == StringTable.mn(1410794943) || text == StringTable.mn(1410794932) || text == StringTable.mn(1410794921) || text == StringTable.mn(1410795102) || text == StringTable.mn(1410795091) || text == StringTable.mn(1410795080))
			{
				result = StringTable.mn(1410807892);
				return result;
			}
			if (text == StringTable.mn(1410795133) || text == StringTable.mn(1410795122) || text == StringTable.mn(1410795111) || text == StringTable.mn(1410795036) || text == StringTable.mn(1410795025) || text == StringTable.mn(1410795014) || text == StringTable.mn(1410795066) || text == StringTable.mn(1410795055))
			{
				result = StringTable.mn(1410802755);
				return result;
			}
		}
		result = StringTable.mn(1410806526);
		return result;
	}
}
internal sealed class TextHelpers
{
	public TextHelpers()
	{
	}

	public static string Capitalize(string text)
	{
		string result;
		if (string.IsNullOrEmpty(text))
		{
			result = string.Empty;
		}
		else if (text.Length == 1)
		{
			result = text.ToUpper();
		}
		else
		{
			result = text[0].ToString().ToUpper() + text.Substring(1);
		}
		return result;
	}
}
public sealed class AppState
{
	public AppState()
	{
	}

	public static string Username()
	{
		return AppState.username;
	}

	public static void Username(string value)
	{
		AppState.username = value;
	}

	private static string username = string.Empty;

	public static string Password()
	{
		return AppState.password;
	}

	public static void Password(string value)
	{
		AppState.password = value;
	}

	private static string password = string.Empty;

	public static string Server()
	{
		return AppState.server;
	}

	public static void Server(string value)
	{
		AppState.server = value;
	}

	private static string server = string.Empty;

	private static double latitude = 0.0;

	private static double longitude = 0.0;

	private static double altitude = 0.0;

	public static double Latitude()
	{
		return AppState.latitude;
	}

	public static void Latitude(double value)
	{
		AppState.latitude = value;
	}

	public static double Longitude()
	{
		return AppState.longitude;
	}

	public static void Longitude(double value)
	{
		AppState.longitude = value;
	}

	public static double Altitude()
	{
		return AppState.altitude;
	}

	public static void Altitude(double value)
	{
		AppState.altitude = value;
	}
}
internal sealed class DataTableHelpers
{
	public DataTableHelpers()
	{
	}

	public static int GetNextId(System.Data.DataTable table)
	{
		int nextId = 0;
		foreach (System.Data.DataRow dataRow in table.Rows)
		{
			nextId = System.Math.Max(nextId, System.Convert.ToInt32(dataRow[StringTable.mn(1410803918)].ToString()) + 1);
		}
		return nextId;
	}

	public static bool RowExists(string name, System.Data.DataTable table)
	{
		bool result = false;
		if (name.Contains(StringTable.mn(1410805605)))
		{
			name = name.Replace(StringTable.mn(1410805605), StringTable.mn(1410807553));
		}
		System.Data.DataView dataView = new System.Data.DataView(table);
		try
		{
			dataView.RowFilter = StringTable.mn(1410807608) + name + StringTable.mn(1410805605);
			dataView.Sort = StringTable.mn(1410803918);
			if (dataView.Count == 1)
			{
				result = true;
			}
		}
		catch (System.Exception)
		{
			result = false;
		}
		return result;
	}

	public static int GetLaunchCount(string name, System.Data.DataTable table)
	{
		int result = 0;
		if (name.Contains(StringTable.mn(1410805605)))
		{
			name = name.Replace(StringTable.mn(1410805605), StringTable.mn(1410807553));
		}
		System.Data.DataView dataView = new System.Data.DataView(table);
		dataView.RowFilter = StringTable.mn(1410807608) + name + StringTable.mn(1410805605);
		dataView.Sort = StringTable.mn(1410803918);
		if (dataView.Count == 1)
		{
			string countText = dataView[0][StringTable.mn(1410805538)].ToString();
			try
			{
				result = System.Convert.ToInt32(countText);
			}
			catch (System.Exception)
			{
				result = 0;
			}
		}
		return result;
	}

	public static System.Data.DataTable LoadCatalogue()
	{
		System.Data.DataSet dataSet = new System.Data.DataSet();
		try
		{
			System.Xml.XmlReaderSettings settings = new System.Xml.XmlReaderSettings { DtdProcessing = System.Xml.DtdProcessing.Prohibit, XmlResolver = null };
			using (System.Xml.XmlReader reader = System.Xml.XmlReader.Create(StringTable.mn(1410805153), settings))
			{
				dataSet.ReadXml(reader);
			}
		}
		catch (System.Exception)
		{
		}
		return dataSet.Tables[0];
	}

	public static System.Data.DataTable LoadOptions()
	{
		System.Data.DataSet dataSet = new System.Data.DataSet();
		try
		{
			System.Xml.XmlReaderSettings settings = new System.Xml.XmlReaderSettings { DtdProcessing = System.Xml.DtdProcessing.Prohibit, XmlResolver = null };
			using (System.Xml.XmlReader reader = System.Xml.XmlReader.Create(StringTable.mn(1410805464), settings))
			{
				dataSet.ReadXml(reader);
			}
		}
		catch (System.Exception)
		{
		}
		return dataSet.Tables[StringTable.mn(1410803879)];
	}
}
public sealed class FeatureFlags
{
	private bool enabled;

	private bool visible;

	private bool locked;

	public FeatureFlags()
	{
	}

	public bool Enabled()
	{
		return this.enabled;
	}

	public void Enabled(bool value)
	{
		this.enabled = value;
	}

	public bool Visible()
	{
		return this.visible;
	}

	public void Visible(bool value)
	{
		this.visible = value;
	}

	public bool Locked()
	{
		return this.locked;
	}

	public void Locked(bool value)
	{
		this.locked = value;
	}
}
public sealed class AppException : System.Exception
{
	public AppException(System.Exception innerException) : base(StringTable.mn(1410795140), innerException)
	{
	}
}
[System.Runtime.InteropServices.ComVisible(false)]
public sealed class LicenseRecord : IIdentifierProvider
{
	private LicenseRecord()
	{
	}

	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public LicenseRecord(string title, int duration, LicenceType kind, System.DateTime expiresOn, string identifier, bool active)
	{
		this.title = title;
		this.kind = kind;
		this.duration = duration;
		this.expiresOn = expiresOn;
		this.identifier = identifier;
		this.active = active;
	}

	public string Title()
	{
		return this.title;
	}

	public DateTime ExpiresOn()
	{
		if (this.Kind() == LicenceType.None || this.Kind() == LicenceType.Purchase)
		{
			throw new System.InvalidOperationException(string.Concat(new object[]
			{
				StringTable.mn(1410795356),
				this.Kind(),
				StringTable.mn(1410795376)
			}));
		}
		return this.expiresOn;
	}

	public int Duration()
	{
		if (this.Kind() == LicenceType.None || this.Kind() == LicenceType.Purchase)
		{
			throw new System.InvalidOperationException(string.Concat(new object[]
			{
				StringTable.mn(1410795360),
				this.Kind(),
				StringTable.mn(1410795376)
			}));
		}
		return this.duration;
	}

	public bool IsActive()
	{
		return this.active;
	}

	public LicenceType Kind()
	{
		return this.kind;
	}

	public string GetIdentifier()
	{
		return this.identifier;
	}

	private string title;

	private LicenceType kind;

	private int duration;

	private DateTime expiresOn;

	private string identifier;

	private bool active;
}
[System.Reflection.DefaultMember("Item")]
[System.Runtime.InteropServices.ComVisible(false)]
public sealed class LicenseList : System.Collections.ObjectModel.ReadOnlyCollection<IIdentifierProvider>
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public LicenseList(System.Collections.Generic.IList<IIdentifierProvider> list) : base(list)
	{
	}

	public IIdentifierProvider GetByIndex(int index)
	{
		return base[index];
	}

	public IIdentifierProvider FindByTitle(string title)
	{
		IIdentifierProvider found = null;
		using (System.Collections.Generic.IEnumerator<IIdentifierProvider> enumerator = base.GetEnumerator())
		{
			while (enumerator.MoveNext())
			{
				IIdentifierProvider item = enumerator.Current;
				if (item.Title() == title)
				{
					found = item;
					break;
				}
			}
		}
		if (found == null)
		{
			throw new System.Collections.Generic.KeyNotFoundException();
		}
		return found;
	}
}
