using System;
using System.IO;
using System.Linq;
using Xunit;

/// <summary>
/// Gives a test its own licence folder: the remote-session branch of LicenceStorage (the user32
/// stand-in reports a session with SSH_CONNECTION set) with ApplicationData in a temporary folder.
/// </summary>
internal sealed class RemoteSession : IDisposable
{
    public readonly string Root = Path.Combine(Path.GetTempPath(), "concord-" + Guid.NewGuid().ToString("N"));
    private readonly string ssh = Environment.GetEnvironmentVariable("SSH_CONNECTION");
    private readonly string xdg = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");

    public RemoteSession()
    {
        Environment.SetEnvironmentVariable("SSH_CONNECTION", "127.0.0.1 50000 127.0.0.1 22");
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Root);
    }

    public LicenceManager Manager() => new LicenceManager(new Version(1, 2, 3, 4), "ConcordTests");

    public LicenceStorage Storage() => new LicenceStorage(new NullLogger(), new Version(1, 2, 3, 4), "ConcordTests");

    public string[] Files() => Directory.GetFiles(Root, "*", SearchOption.AllDirectories);

    public void Dispose()
    {
        Environment.SetEnvironmentVariable("SSH_CONNECTION", ssh);
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", xdg);
        if (Directory.Exists(Root)) Directory.Delete(Root, true);
    }
}

public sealed class LicenceManagerTests : IDisposable
{
    private readonly RemoteSession session = new RemoteSession();

    public void Dispose() => session.Dispose();

    [Fact]
    public void EachConstructionCountsOneUseOfTheStoredCount()
    {
        session.Storage().SetCount(3);
        Assert.Equal(4, session.Manager().UsageCount);
        Assert.Equal(5, session.Manager().UsageCount);
    }

    [Fact]
    public void WithoutAStoredCountNothingIsCounted()
    {
        session.Manager();
        Assert.Null(session.Manager().UsageCount);
        Assert.Empty(session.Files());
    }

    [Fact]
    public void ActivateWithoutATokenIsNotYetRegistered()
    {
        var manager = session.Manager();
        Assert.Equal(ServiceResult.ErrorNotYetRegistered, manager.Activate(false));
        Assert.Equal(ServiceResult.ErrorNotYetRegistered, manager.Activate(true));
        Assert.False(manager.IsRegistered);
        Assert.False(manager.ServerContacted);
        Assert.Null(manager.RegistrationDates);
    }

    [Fact]
    public void DeactivateWithoutATokenIsNotYetRegistered()
    {
        var manager = session.Manager();
        Assert.Equal(RegisterResult.ErrorNotYetRegistered, manager.Deactivate());
        Assert.False(manager.ServerContacted);
    }

    [Fact]
    public void ALicenceFileTheTestWritesRegistersNothing()
    {
        var file = Path.Combine(session.Root, "test.lic");
        Directory.CreateDirectory(session.Root);
        File.WriteAllText(file, "<licence><key>TEST-KEY</key><valid>true</valid><token /></licence>");
        var manager = session.Manager();

        Assert.Equal(LicenceResult.ErrorUnspecified, manager.Validate(file));
        Assert.False(manager.IsRegistered);
        Assert.Null(manager.UsageCount);
        Assert.Equal(ServiceResult.ErrorNotYetRegistered, manager.Activate(false));
    }

    [Fact]
    public void ValidateNeedsAFileName()
    {
        Assert.Equal(LicenceResult.ErrorLicenceFilenameNullOrEmpty, session.Manager().Validate(""));
    }

    [Fact]
    public void AMissingLicenceFileCannotBeRead()
    {
        Assert.Equal(LicenceResult.ErrorCouldNotReadLicence, session.Manager().Validate(Path.Combine(session.Root, "none.lic")));
    }

    [Fact]
    public void AMalformedLicenceFileCountsAsTampered()
    {
        var file = Path.Combine(session.Root, "broken.lic");
        Directory.CreateDirectory(session.Root);
        File.WriteAllText(file, "<licence><key>");
        Assert.Equal(LicenceResult.ErrorTampered, session.Manager().Validate(file));
    }

    [Fact]
    public void AnUnsignedOrForgedTokenNeverVerifies()
    {
        var token = new ProductRecord(new NullLogger());
        Assert.False(token.VerifySignature());
        token.Signature(Convert.ToBase64String(new byte[128]));
        Assert.False(token.VerifySignature());
    }
}

public sealed class LicenceStorageTests : IDisposable
{
    private readonly RemoteSession session = new RemoteSession();

    public void Dispose() => session.Dispose();

    [Fact]
    public void TheUsageCountIsKeptAtOffset100OfA500ByteFileInTheUsersFolder()
    {
        session.Storage().SetCount(7);

        var file = session.Files().Single();
        var bytes = File.ReadAllBytes(file);
        Assert.Equal(500, bytes.Length);
        Assert.Equal(7, BitConverter.ToInt32(bytes, 100));
        Assert.Equal(Environment.UserName, Path.GetFileName(Path.GetDirectoryName(file)));
        Assert.Equal(7, session.Storage().TrialCount);
    }

    [Fact]
    public void AShortUsageFileHoldsNoCount()
    {
        session.Storage().SetCount(7);
        File.WriteAllBytes(session.Files().Single(), new byte[103]);
        Assert.Null(session.Storage().TrialCount);
    }

    [Fact]
    public void LicenceTextIsKeptUntilTheFilesAreCleared()
    {
        var storage = session.Storage();
        storage.SetValue("<licence>text</licence>");
        storage.SetCount(1);
        Assert.Equal("<licence>text</licence>", session.Storage().UserPreferencesRaw);

        storage.ClearTrialFile();
        Assert.Empty(session.Files());
        Assert.Null(storage.UserPreferencesRaw);
        Assert.Null(storage.TrialCount);
    }

    [Fact]
    public void InARemoteSessionTheUserNameIdentifiesTheMachine()
    {
        ILicenceSettings settings = session.Storage();
        Assert.True(settings.IsTerminalServer);
        Assert.Equal(Environment.UserName, settings.HardwareId);
    }

    [Fact]
    public void OnTheMachineItselfTheIdentifierIsAHashOfTheHardwarePieces()
    {
        // Outside a remote session the folder is machine-wide (CommonApplicationData); it is removed afterwards.
        Environment.SetEnvironmentVariable("SSH_CONNECTION", null);
        var name = "ConcordTests-" + Guid.NewGuid().ToString("N");
        var common = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        var before = Directory.GetDirectories(common);
        try
        {
            var storage = new LicenceStorage(new NullLogger(), new Version(1, 0), name);
            var pieces = storage.IdentificationPieces.Split(new[] { ", " }, StringSplitOptions.None);

            Assert.Equal(88, storage.Identifier.Length);
            Assert.DoesNotContain("+", storage.Identifier);
            Assert.Equal(storage.Identifier, new LicenceStorage(new NullLogger(), new Version(1, 0), name).Identifier);
            Assert.Equal(6, pieces.Length);
            Assert.Matches("^[0-9a-f]{32}$", pieces[3]);
            Assert.Equal(Environment.ProcessorCount.ToString(), pieces[5]);
            Assert.False(storage.IsVirtualMachine);
        }
        finally
        {
            foreach (var dir in Directory.GetDirectories(common))
            {
                if (Directory.Exists(Path.Combine(dir, name))) Directory.Delete(Path.Combine(dir, name), true);
                if (!before.Contains(dir) && !Directory.EnumerateFileSystemEntries(dir).Any()) Directory.Delete(dir);
            }
        }
    }
}
