/// <summary>
/// The catalogue entry picked in the manage lists (its path in filter form and its name), the
/// search term, and the folder of an entry that could not be opened.
/// </summary>
internal sealed class SessionState
{
	private static string selectedId = string.Empty;

	private static string selectedName = string.Empty;

	private static string searchTerm = string.Empty;

	private static string directory = string.Empty;

	public static string GetSelectedId()
	{
		return SessionState.selectedId;
	}

	public static string GetSelectedName()
	{
		return SessionState.selectedName;
	}

	public static void StoreSelection(string id, string name, string term)
	{
		SessionState.selectedId = id;
		SessionState.selectedName = name;
		SessionState.searchTerm = term;
	}

	public static string GetSearchTerm()
	{
		return SessionState.searchTerm;
	}

	public static void SetFilterText(string value)
	{
		SessionState.searchTerm = value;
	}

	// The result lists hold dropped items or items found by the folder search.
	public static bool ResultsFromDrop()
	{
		return AppSettings.DropImport();
	}

	public static bool ResultsFromSearch()
	{
		return AppSettings.SearchImport();
	}

	public static string GetDirectory()
	{
		return SessionState.directory;
	}

	public static void StoreDirectory(string value)
	{
		SessionState.directory = value;
	}
}
