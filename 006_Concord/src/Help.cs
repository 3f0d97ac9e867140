namespace Concord;

/// <summary>
/// Help window opened by F1 and the help button: a plain text page.
/// </summary>
public sealed class Help : System.Windows.Window
{
    public Help()
    {
        Title = "Help";
        Content = new System.Windows.Controls.TextBlock { Margin = new System.Windows.Thickness(10), TextWrapping = System.Windows.TextWrapping.Wrap, Text = "Point at a group icon to see its categories and click a category to list its entries; click an entry to open it. Type in the search box to filter the list. To add entries, drop files, shortcuts or links on the add tab or search a folder, then name each one and choose its category. Drag an entry onto a category button to move it, or onto the bin to delete it." };
    }
}

/// <summary>
/// Help window of the settings tab: a plain text page.
/// </summary>
public sealed class SettingsHelp : System.Windows.Window
{
    public SettingsHelp()
    {
        Title = "Settings help";
        Content = new System.Windows.Controls.TextBlock { Margin = new System.Windows.Thickness(10), TextWrapping = System.Windows.TextWrapping.Wrap, Text = "Choose the options and press save: the settings are written at once and a summary shows each one. The shortcut options decide whether a dropped shortcut is moved to the program's folder or deleted after it is added. Clean-up removes entries whose file no longer exists." };
    }
}
