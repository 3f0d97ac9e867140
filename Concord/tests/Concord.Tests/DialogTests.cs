using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Xunit;

/// <summary>Drives DialogPresenter's dialogs from the test: a helper thread finds the open form and works it.</summary>
public sealed class DialogTests
{
    private static void Drive(Func<Form, bool> match, Action<Form> act)
    {
        new Thread(() =>
        {
            for (var i = 0; i < 200; i++)
            {
                Thread.Sleep(50);
                var form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && match(f));
                if (form != null)
                {
                    form.Invoke(new Action(() => act(form)));
                    return;
                }
            }
        }) { IsBackground = true }.Start();
    }

    private static Control Find(Control parent, Func<Control, bool> match) =>
        parent.Controls.Cast<Control>().Select(c => match(c) ? c : Find(c, match)).FirstOrDefault(c => c != null);

    private static Control Named(Control parent, string name) => Find(parent, c => c.Name == name);

    [Fact]
    public void ProxyLoginReturnsTheTypedCredential()
    {
        Drive(f => f.Name == "credForm", f =>
        {
            Named(f, "tbUsername").Text = "alice";
            Named(f, "tbPassword").Text = "secret";
            Named(f, "tbDomain").Text = "LAN";
            ((Button)Named(f, "OK")).PerformClick();
        });

        var credential = new DialogPresenter().GetNetworkCredentials();

        Assert.Equal("alice", credential.UserName);
        Assert.Equal("secret", credential.Password);
        Assert.Equal("LAN", credential.Domain);
    }

    [Fact]
    public void ACancelledProxyLoginGivesNoCredential()
    {
        Drive(f => f.Name == "credForm", f =>
        {
            Named(f, "tbUsername").Text = "alice";
            ((Button)Named(f, "Cancel")).PerformClick();
        });

        Assert.Null(new DialogPresenter().GetNetworkCredentials());
    }

    [Fact]
    public void TheDetailsWindowClosesOnOk()
    {
        string title = null;
        Drive(f => f.Name == "messageForm", f =>
        {
            title = f.Text;
            ((Button)Named(f, "OK")).PerformClick();
        });

        new DialogPresenter().Record(false, "licensed", LicenceResult.Okay, null, DateTime.Now);

        Assert.Equal("Licensing information", title);
    }

    [Fact]
    public void PickFileReturnsTheChosenLicenceFile()
    {
        var file = Path.Combine(Path.GetTempPath(), "concord-" + Guid.NewGuid().ToString("N") + ".lic");
        File.WriteAllText(file, "<licence />");
        try
        {
            Drive(f => f.Text == "Choose a license file to check", f =>
            {
                // The file name box is the text box of the dialog that starts out empty.
                Find(f, c => c is ComboBox && c.Text == "").Text = file;
                ((Button)Find(f, c => c is Button && c.Text == "Open")).PerformClick();
            });

            Assert.Equal(file, new DialogPresenter().PickFile());
        }
        finally { File.Delete(file); }
    }
}
