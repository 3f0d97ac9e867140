using System;
using System.Collections.Generic;
using System.IO;
using Xunit;

public sealed class HelperTests
{
    [Fact]
    public void AFileWithoutVersionDetailsIsDescribedByItsCapitalisedName()
    {
        var file = Path.Combine(Path.GetTempPath(), "notes-" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".txt");
        File.WriteAllText(file, "text");
        try
        {
            Assert.Equal("N" + Path.GetFileNameWithoutExtension(file).Substring(1), FileHelpers.GetFileDescription(file));
            Assert.Equal(Path.GetFileName(file), FileHelpers.GetFileName(file));
            Assert.Equal(StringTable.mn(1410805169), FileHelpers.GetFileVersion(file));
        }
        finally { File.Delete(file); }
    }

    [Fact]
    public void TheDirectoryIsTheTextBeforeTheLastBackslash()
    {
        Assert.Equal(@"C:\Tools\Bin", FileHelpers.GetDirectory(@"C:\Tools\Bin\run.exe"));
        Assert.Equal(string.Empty, FileHelpers.GetDirectory("run.exe"));
    }

    [Fact]
    public void LicencesAreFoundByTitle()
    {
        var first = new LicenseRecord("Base", 10, LicenceType.Periodic, DateTime.Today, "B-1", true);
        var second = new LicenseRecord("Extra", 3, LicenceType.Demo, DateTime.Today, "E-1", false);
        var list = new LicenseList(new List<IIdentifierProvider> { first, second });

        Assert.Same(second, list.FindByTitle("Extra"));
        Assert.Throws<KeyNotFoundException>(() => list.FindByTitle("Other"));
    }

    [Fact]
    public void OnlyTimedLicencesHaveAnExpiry()
    {
        var demo = new LicenseRecord("Demo", 3, LicenceType.Demo, new DateTime(2030, 1, 2), "D-1", true);
        var bought = new LicenseRecord("Full", 0, LicenceType.Purchase, new DateTime(2030, 1, 2), "F-1", true);

        Assert.Equal(new DateTime(2030, 1, 2), demo.ExpiresOn());
        Assert.Equal(3, demo.Duration());
        Assert.Throws<InvalidOperationException>(() => bought.ExpiresOn());
        Assert.Throws<InvalidOperationException>(() => bought.Duration());
    }
}
