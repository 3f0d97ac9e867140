// Stand-in for the missing string table of this assembly: it decodes nothing and returns the
// placeholder "S" followed by the id, e.g. StringTable.Get(1410795318) returns "S1410795318".
internal static class StringTable
{
	internal static string Get(int id)
	{
		return "S" + id;
	}

	internal static string mn(int id)
	{
		return "S" + id;
	}
}
