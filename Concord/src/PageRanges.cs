/// <summary>
/// Kinds of item in the last drop: a program file, a shortcut, or a text or URL.
/// </summary>
internal sealed class PageRanges
{
	private static bool program;

	private static bool shortcut;

	private static bool text;

	public static bool ho()
	{
		return PageRanges.program;
	}

	public static void ho(bool value)
	{
		PageRanges.program = value;
	}

	public static bool hp()
	{
		return PageRanges.shortcut;
	}

	public static void hp(bool value)
	{
		PageRanges.shortcut = value;
	}

	public static bool hq()
	{
		return PageRanges.text;
	}

	public static void hq(bool value)
	{
		PageRanges.text = value;
	}
}
