/// <summary>
/// Kinds of item in the last drop: a program file, a shortcut, or a text or URL.
/// </summary>
internal sealed class PageRanges
{
	private static bool program;

	private static bool shortcut;

	private static bool text;

	public static bool ProgramDropped()
	{
		return PageRanges.program;
	}

	public static void ProgramDropped(bool value)
	{
		PageRanges.program = value;
	}

	public static bool ShortcutDropped()
	{
		return PageRanges.shortcut;
	}

	public static void ShortcutDropped(bool value)
	{
		PageRanges.shortcut = value;
	}

	public static bool TextDropped()
	{
		return PageRanges.text;
	}

	public static void TextDropped(bool value)
	{
		PageRanges.text = value;
	}
}
