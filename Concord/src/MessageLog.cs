/// <summary>
/// Conditions of the background file search: folder, name part, extension patterns, a typed
/// extension, and whether subfolders and folders are searched.
/// </summary>
internal sealed class MessageLog
{
	private static string folder = string.Empty;

	private static string namePart = string.Empty;

	private static string patterns = string.Empty;

	private static string extension = string.Empty;

	private static bool subfolders;

	private static bool directories;

	public static string SearchFolder()
	{
		return MessageLog.folder;
	}

	public static void SearchFolder(string value)
	{
		MessageLog.folder = value;
	}

	public static bool IncludeSubfolders()
	{
		return MessageLog.subfolders;
	}

	public static void IncludeSubfolders(bool value)
	{
		MessageLog.subfolders = value;
	}

	public static string NamePart()
	{
		return MessageLog.namePart;
	}

	public static void NamePart(string value)
	{
		MessageLog.namePart = value;
	}

	public static string ExtensionPatterns()
	{
		return MessageLog.patterns;
	}

	public static void ExtensionPatterns(string value)
	{
		MessageLog.patterns = value;
	}

	public static string TypedExtension()
	{
		return MessageLog.extension;
	}

	public static void TypedExtension(string value)
	{
		MessageLog.extension = value;
	}

	public static bool SearchDirectories()
	{
		return MessageLog.directories;
	}

	public static void SearchDirectories(bool value)
	{
		MessageLog.directories = value;
	}
}
