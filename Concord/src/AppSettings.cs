/// <summary>
/// Window-wide state of the launcher: the current category, the drop and search modes, and the
/// paths found by the background file search.
/// </summary>
internal sealed class AppSettings
{
	private static System.Collections.Generic.List<string> results = new System.Collections.Generic.List<string>();

	private static string category = string.Empty;

	private static bool textDrop;

	private static bool fileDrop;

	private static bool readFiles;

	private static bool dropImport;

	private static bool searchImport;

	private static bool serverFilter;

	public static System.Collections.Generic.List<string> aee()
	{
		return AppSettings.results;
	}

	public static string dy()
	{
		return AppSettings.category;
	}

	public static void dy(string value)
	{
		AppSettings.category = value;
	}

	// Text or URL drop, set when the drag enters the drop list.
	public static bool aen()
	{
		return AppSettings.textDrop;
	}

	public static void dv(bool value)
	{
		AppSettings.textDrop = value;
	}

	// File drop.
	public static bool aem()
	{
		return AppSettings.fileDrop;
	}

	public static void dw(bool value)
	{
		AppSettings.fileDrop = value;
	}

	// Each dropped file is read (version, shortcut target).
	public static bool aek()
	{
		return AppSettings.readFiles;
	}

	public static void dx(bool value)
	{
		AppSettings.readFiles = value;
	}

	// Items come from a drop: the pending list is the preview of the dropped items.
	public static bool aeo()
	{
		return AppSettings.dropImport;
	}

	public static void dy(bool value)
	{
		AppSettings.dropImport = value;
	}

	// Items come from the folder search.
	public static bool aep()
	{
		return AppSettings.searchImport;
	}

	public static void ea(bool value)
	{
		AppSettings.searchImport = value;
	}

	// Filter the catalogue by AppState.Server() instead of the search term; nothing sets it.
	public static bool ek()
	{
		return AppSettings.serverFilter;
	}
}
