namespace Concord;

/// <summary>
/// Help window opened by F1 and the help button.
/// </summary>
public sealed class Help : System.Windows.Window
{
    public Help()
    {
        Title = "Help";
    }
}

/// <summary>
/// Help window of the settings tab.
/// </summary>
public sealed class SettingsHelp : System.Windows.Window
{
    public SettingsHelp()
    {
        Title = "Settings help";
    }
}
