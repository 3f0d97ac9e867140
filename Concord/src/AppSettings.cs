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

	public static System.Collections.Generic.List<string> FoundPaths()
	{
		return AppSettings.results;
	}

	public static string CurrentCategory()
	{
		return AppSettings.category;
	}

	public static void CurrentCategory(string value)
	{
		AppSettings.category = value;
	}

	// Text or URL drop, set when the drag enters the drop list.
	public static bool IsTextDrop()
	{
		return AppSettings.textDrop;
	}

	public static void IsTextDrop(bool value)
	{
		AppSettings.textDrop = value;
	}

	// File drop.
	public static bool IsFileDrop()
	{
		return AppSettings.fileDrop;
	}

	public static void IsFileDrop(bool value)
	{
		AppSettings.fileDrop = value;
	}

	// Each dropped file is read (version, shortcut target).
	public static bool ReadDroppedFiles()
	{
		return AppSettings.readFiles;
	}

	public static void ReadDroppedFiles(bool value)
	{
		AppSettings.readFiles = value;
	}

	// Items come from a drop: the pending list is the preview of the dropped items.
	public static bool DropImport()
	{
		return AppSettings.dropImport;
	}

	public static void DropImport(bool value)
	{
		AppSettings.dropImport = value;
	}

	// Items come from the folder search.
	public static bool SearchImport()
	{
		return AppSettings.searchImport;
	}

	public static void SearchImport(bool value)
	{
		AppSettings.searchImport = value;
	}

	// Filter the catalogue by AppState.Server() instead of the search term; nothing sets it.
	public static bool ServerFilter()
	{
		return AppSettings.serverFilter;
	}
}
