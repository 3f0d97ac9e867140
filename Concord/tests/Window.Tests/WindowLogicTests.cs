// The window's own logic that runs without WPF: the catalogue and options tables as the window
// writes and reads them, the next id and the import rules for dropped files.
// The tables' file names are hidden strings, so their placeholders are files in a folder of the test.
using System;
using System.Data;
using System.IO;
using Xunit;

public class WindowLogicTests : IDisposable
{
    private readonly string folder = Path.Combine(Path.GetTempPath(), "window-tests-" + Guid.NewGuid().ToString("N"));
    private readonly string previous = Environment.CurrentDirectory;

    public WindowLogicTests()
    {
        Directory.CreateDirectory(folder);
        Environment.CurrentDirectory = folder;
    }

    public void Dispose()
    {
        Environment.CurrentDirectory = previous;
        Directory.Delete(folder, true);
    }

    private static string S(int id) => StringTable.mn(id);

    // The catalogue's columns as BuildResultSchema adds them.
    private static DataTable Catalogue(params int[] ids)
    {
        DataTable table = new DataTable(S(1410804562));
        table.Columns.Add(S(1410803918), typeof(int));
        foreach (int column in new[] { 1410803909, 1410803958, 1410803942, 1410805203, 1410805137, 1410805184 })
        {
            table.Columns.Add(S(column), typeof(string));
        }
        table.Columns.Add(S(1410803859), typeof(int));
        table.Columns.Add(S(1410805538), typeof(int));
        foreach (int id in ids)
        {
            table.Rows.Add(id, "Entry " + id, "group", "category", @"C:\Apps\e" + id + ".exe", "1.0", "note", 0, 3);
        }
        return table;
    }

    [Fact]
    public void CatalogueWrittenAsSaveRecordDoesIsReadBackBySearch()
    {
        Catalogue(0, 1).WriteXml(S(1410805153));

        DataTable read = DataTableHelpers.LoadCatalogue();

        Assert.Equal(2, read.Rows.Count);
        Assert.Equal(@"C:\Apps\e1.exe", read.Rows[1][S(1410805203)]);
        Assert.Equal("3", read.Rows[0][S(1410805538)]);
    }

    [Fact]
    public void SearchWithoutCatalogueFileFails()
    {
        // RunSearch catches this and keeps its emptied table.
        Assert.Throws<IndexOutOfRangeException>(() => DataTableHelpers.LoadCatalogue());
    }

    [Fact]
    public void OptionsRowIsReadBackUnderItsTableName()
    {
        DataTable options = new DataTable(S(1410803879));
        options.Columns.Add(S(1410805533), typeof(string));
        options.Columns.Add(S(1410805716), typeof(int));
        options.Rows.Add(S(1410805572), 1);
        options.WriteXml(S(1410805464));

        DataTable read = DataTableHelpers.LoadOptions();

        Assert.Equal("1", read.Rows[0][S(1410805716)]);
    }

    [Fact]
    public void NextIdFollowsTheHighestIdReadFromTheCatalogueNotTheLastRow()
    {
        Catalogue(9, 10, 2).WriteXml(S(1410805153));

        Assert.Equal(11, DataTableHelpers.GetNextId(DataTableHelpers.LoadCatalogue()));
        Assert.Equal(0, DataTableHelpers.GetNextId(Catalogue()));
    }

    [Fact]
    public void DroppedProgramGivesItsVersionAndDescription()
    {
        string program = typeof(ConfigHost).Assembly.Location;

        Assert.Equal("1.0.0.0", FileHelpers.GetFileVersion(program));
        Assert.Equal("Concord", FileHelpers.GetFileDescription(program));
        Assert.Equal("Concord.dll", FileHelpers.GetFileName(program));
    }

    [Fact]
    public void UnknownExtensionGetsTheDefaultCategory()
    {
        Assert.Equal(S(1410806526), FileHelpers.GetCategoryName(".unknown"));
    }
}
