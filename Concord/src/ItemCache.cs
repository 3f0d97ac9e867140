/// <summary>
/// The entry being added: the values of the selected preview row and of the add form, read by
/// SaveRecord, ShowSummary and ApplyFileActions.
/// </summary>
internal sealed class ItemCache
{
	private static string shortcutPath = string.Empty;

	// Each dropped shortcut's path by its link name, so the selected row's shortcut is the one
	// moved or deleted.
	private static readonly System.Collections.Generic.Dictionary<string, string> droppedShortcuts = new System.Collections.Generic.Dictionary<string, string>();

	private static string group = string.Empty;

	private static string name = string.Empty;

	private static string version = string.Empty;

	private static string path = string.Empty;

	private static string description = string.Empty;

	private static string linkName = string.Empty;

	private static string target = string.Empty;

	private static int mode;

	private static int counter;

	public static string ShortcutPath()
	{
		return ItemCache.shortcutPath;
	}

	public static void ShortcutPath(string value)
	{
		ItemCache.shortcutPath = value;
	}

	public static void EntryMode(int value)
	{
		ItemCache.mode = value;
	}

	public static int EntryMode()
	{
		return ItemCache.mode;
	}

	public static string EntryGroup()
	{
		return ItemCache.group;
	}

	public static void EntryGroup(string value)
	{
		ItemCache.group = value;
	}

	public static void LaunchCount(int value)
	{
		ItemCache.counter = value;
	}

	public static int LaunchCount()
	{
		return ItemCache.counter;
	}

	public static string EntryName()
	{
		return ItemCache.name;
	}

	public static void EntryName(string value)
	{
		ItemCache.name = value;
	}

	public static string EntryVersion()
	{
		return ItemCache.version;
	}

	public static void EntryVersion(string value)
	{
		ItemCache.version = value;
	}

	public static string EntryPath()
	{
		return ItemCache.path;
	}

	public static void EntryPath(string value)
	{
		ItemCache.path = value;
	}

	public static string EntryDescription()
	{
		return ItemCache.description;
	}

	public static void EntryDescription(string value)
	{
		ItemCache.description = value;
	}

	public static string LinkName()
	{
		return ItemCache.linkName;
	}

	public static void LinkName(string value)
	{
		ItemCache.linkName = value;
		ItemCache.droppedShortcuts[value] = ItemCache.shortcutPath;
	}

	// File name column of the selected row: the shortcut's own name for a dropped shortcut, whose
	// path it selects; any other row selects no shortcut.
	public static void SelectLinkName(string value)
	{
		ItemCache.linkName = value;
		if (!ItemCache.droppedShortcuts.TryGetValue(value, out ItemCache.shortcutPath))
		{
			ItemCache.shortcutPath = string.Empty;
		}
	}

	public static void SelectedTarget(string value)
	{
		ItemCache.target = value;
	}

	public static void ShortcutTarget(string value)
	{
		ItemCache.target = value;
	}

	public static void ClearEntry()
	{
		ItemCache.shortcutPath = string.Empty;
		ItemCache.group = string.Empty;
		ItemCache.name = string.Empty;
		ItemCache.version = string.Empty;
		ItemCache.path = string.Empty;
		ItemCache.description = string.Empty;
		ItemCache.linkName = string.Empty;
		ItemCache.target = string.Empty;
		ItemCache.mode = 0;
		ItemCache.counter = 0;
	}
}
