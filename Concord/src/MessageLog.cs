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

	public static string aex()
	{
		return MessageLog.folder;
	}

	public static void gp(string value)
	{
		MessageLog.folder = value;
	}

	public static bool gp()
	{
		return MessageLog.subfolders;
	}

	public static void gp(bool value)
	{
		MessageLog.subfolders = value;
	}

	public static string gr()
	{
		return MessageLog.namePart;
	}

	public static void gr(string value)
	{
		MessageLog.namePart = value;
	}

	public static string gq()
	{
		return MessageLog.patterns;
	}

	public static void gq(string value)
	{
		MessageLog.patterns = value;
	}

	public static string aew()
	{
		return MessageLog.extension;
	}

	public static void go(string value)
	{
		MessageLog.extension = value;
	}

	public static bool go()
	{
		return MessageLog.directories;
	}

	public static void go(bool value)
	{
		MessageLog.directories = value;
	}
}
