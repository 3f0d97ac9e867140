/*
 * Handles the main window's events for a catalogue of entries held in CatalogueTable, with
 * settings held in OptionsTable; each handler here that changes a row calls AcceptChanges and then
 * writes the whole table back to XML. A click on a result opens an entry through the shell and
 * raises its launch count, or shows a path message if the open fails. Drops on the three main tab
 * buttons move the selected entry into that button's category, and a drop on the delete target
 * removes it, with an optional confirm popup. The options handler turns control states into 0/1
 * flags, saves them and shows a colored report. SessionState carries the selected id, name and
 * search term between handlers, and RunSearch, ApplyFilter and the category color methods redraw
 * the view after each change.
 */
namespace Concord
{
  using System;
  using System.Data;
  using System.Windows;
  using System.Windows.Media;
  using System.Diagnostics;
  using System.Windows.Input;
  using System.Windows.Controls;
  using System.Windows.Documents;
  using System.Windows.Markup;
  using System.Collections;
  using FolderBrowserDialog = System.Windows.Forms.FolderBrowserDialog;

  public sealed partial class Window1 : Window, IComponentConnector, IStyleConnector
  {
    /// <summary>
    /// Puts the input form back to its starting state: navigation buttons, the error line, filter
    /// fields, scan labels, the results list, all eighteen option radios and the expander fields.
    /// ResetView calls it first and then resets the rest of the window. The final Focus call comes
    /// after NameFilterBox has been re-enabled above, because a disabled control cannot take
    /// keyboard focus.
    /// </summary>
    private void ResetInputState()
    {
      PreviousButton.Visibility = Visibility.Collapsed;
      ScanPauseButton.Visibility = Visibility.Collapsed;
      NextButton.Visibility = Visibility.Visible;
      CancelButton.Visibility = Visibility.Visible;
      CancelButton.IsEnabled = true;
      ErrorText.Text = StringTable.Get(1410804583);
      ErrorText.Visibility = Visibility.Hidden;
      NameFilterBox.IsEnabled = true;
      LocationCombo.IsEnabled = true;
      LocationCombo.SelectedIndex = 0;
      SettingsTextBoxTwo.Text = StringTable.Get(1410806462);
      SettingsBrowseButton.IsEnabled = true;
      SettingsLabelThree.Content = string.Empty;
      ExpanderLabelOne.Content = string.Empty;
      ExpanderLabelTwo.Content = string.Empty;
      NameFilterBox.Text = string.Empty;
      ScanLabelOne.Visibility = Visibility.Visible;
      ScanLabelOne.Content = StringTable.Get(1410806619);
      DetailLabelOne.Visibility = Visibility.Collapsed;
      DetailLabelTwo.Visibility = Visibility.Collapsed;
      // Clearing ItemsSource drops the old results so that no stale rows stay visible until a new
      // scan binds the list again.
      ScanResultsList.ItemsSource = null;
      BottomBorder.Visibility = Visibility.Visible;
      ScanResultsList.Visibility = Visibility.Visible;
      OptionRadioOne.IsChecked = false;
      OptionRadioTwo.IsChecked = false;
      OptionRadioThree.IsChecked = false;
      OptionRadioSix.IsChecked = false;
      OptionRadioFour.IsChecked = false;
      OptionRadioFive.IsChecked = false;
      OptionRadioNine.IsChecked = false;
      OptionRadioSeven.IsChecked = false;
      OptionRadioEight.IsChecked = false;
      OptionRadioTwelve.IsChecked = false;
      OptionRadioTen.IsChecked = false;
      OptionRadioEleven.IsChecked = false;
      OptionRadioFifteen.IsChecked = false;
      OptionRadioThirteen.IsChecked = false;
      OptionRadioFourteen.IsChecked = false;
      OptionRadioSixteen.IsChecked = false;
      OptionRadioSeventeen.IsChecked = false;
      OptionRadioEighteen.IsChecked = false;
      // ExpanderRadioOne is set after all the option radios are cleared, so one of the two
      // expander radios is always checked once the reset is done.
      ExpanderRadioOne.IsChecked = true;
      ExpanderRadioTwo.IsChecked = false;
      ExpanderTextBoxOne.Text = string.Empty;
      ExpanderTextBoxTwo.Text = string.Empty;
      ExpanderTextBoxThree.Text = string.Empty;
      // ExpanderButtonTwo is disabled and grayed together, and the two text boxes it depends on
      // are marked valid again so no error styling carries over.
      ExpanderButtonTwo.IsEnabled = false;
      ExpanderButtonTwo.Foreground = Brushes.Gray;
      this.MarkValid(ExpanderTextBoxTwo);
      this.MarkValid(ExpanderTextBoxThree);
      ExpanderLabelThree.Foreground = Brushes.Black;
      ExpanderLabelThree.Content = StringTable.Get(1410806075);
      ExpanderTextOne.FontWeight = FontWeights.Normal;
      ExpanderTextTwo.FontWeight = FontWeights.Normal;
      ExpanderTextOne.Text = StringTable.Get(1410806642);
      ExpanderTextTwo.Text = StringTable.Get(1410806551);
      NameFilterBox.Focus();
    }

    /// <summary>
    /// Runs on a mouse click in the results list. The list is hit-tested at the cursor, so a click
    /// on empty space returns null and does nothing. For a hit, the entry's launch count is raised
    /// by one and saved, the file is opened, and the search is rerun on the entry's category so the
    /// view shows the new count.
    /// </summary>
    private void OpenSelectedItem(
      object sender,
      MouseButtonEventArgs e)
    {
      System.Windows.Controls.ListBox listBox = (System.Windows.Controls.ListBox) sender;
      object dataItem = HitTestListItem(listBox, e.GetPosition(listBox));
      string searchedTerm = string.Empty;
      int launchCount;
      if (dataItem != null)
      {
        searchedTerm = (dataItem as DataRowView).Row[StringTable.Get(1410803942)].ToString();
        string entryPath = (dataItem as DataRowView).Row[StringTable.Get(1410805203)].ToString();
        // The launch count is read with the path exactly as stored in the row, before any
        // rewriting below.
        launchCount = DataTableHelpers.GetLaunchCount(entryPath, CatalogueTable);
        // The path is rewritten before it is placed into the Select filter. The string being
        // replaced is the same token that closes the filter expression, so the rewrite keeps the
        // path from ending the expression early.
        if (entryPath.Contains(StringTable.Get(1410805605)))
          entryPath = entryPath.Replace(StringTable.Get(1410805605), StringTable.Get(1410807553));
        DataRow[] dataRowArray = CatalogueTable.Select(StringTable.Get(1410807608) + entryPath + StringTable.Get(1410805605));
        // Only the first matching row is updated. For example, a stored count of 3 becomes 4, and
        // AcceptChanges plus WriteXml save it to disk at once.
        dataRowArray[0][StringTable.Get(1410805538)] = launchCount + 1;
        CatalogueTable.AcceptChanges();
        CatalogueTable.WriteXml(StringTable.Get(1410805153));
        // The directory and file name are split from the rewritten path, so both the full path and
        // the directory are turned back to their original form before launching.
        string FilePath = FileHelpers.GetDirectory(entryPath);
        string FileName = FileHelpers.GetFileName(entryPath);
        if (entryPath.Contains(StringTable.Get(1410807553)))
          entryPath = entryPath.Replace(StringTable.Get(1410807553), StringTable.Get(1410805605));
        if (FilePath.Contains(StringTable.Get(1410807553)))
          FilePath = FilePath.Replace(StringTable.Get(1410807553), StringTable.Get(1410805605));
        this.LaunchProcess(FilePath, entryPath, FileName);
        // searchedTerm is the category column value read above, so the list is refreshed for the
        // category the opened entry belongs to.
        this.RunSearch(searchedTerm);
      }
    }

    /// <summary>
    /// Opens the file through the shell with its own folder as the working directory.
    /// UseShellExecute lets documents open in their associated program, not only executables. Any
    /// exception from Start is caught and turned into the path status popup rather than passed up.
    /// Dispose releases only this Process object and does not close the program that was started.
    /// </summary>
    private void LaunchProcess(string FilePath, string CompleteFilePath, string FileName)
    {
      Process app = new Process();
      app.StartInfo.FileName = CompleteFilePath;
      app.StartInfo.WorkingDirectory = FilePath;
      app.StartInfo.UseShellExecute = true;
      try
      {
        app.Start();
      }
      catch (Exception)
      {
        this.ShowPathStatus(FilePath, FileName);
      }
      app.Dispose();
    }

    /// <summary>
    /// Explains why an entry could not be opened. The title names the file in bold. The body uses
    /// one message when the folder no longer exists and another when it does. Only in the second
    /// case are the label and close button shown and the folder stored in SessionState for later
    /// use. In both cases the popup opens and the window is dimmed to half opacity.
    /// </summary>
    private void ShowPathStatus(string FilePath, string FileName)
    {
      // Setting Text to empty clears the inlines left from an earlier call, so the Inlines.Add
      // calls below do not append to an old title.
      DetailsTitleText.Text = string.Empty;
      DetailsBodyText.Text = string.Empty;
      DetailsLabel.Visibility = Visibility.Collapsed;
      DetailsCloseButton.Visibility = Visibility.Collapsed;
      DetailsTitleText.Inlines.Add(new Run(StringTable.Get(1410806577)));
      DetailsTitleText.Inlines.Add(new Bold(new Run(FileName)));
      if (!System.IO.Directory.Exists(FilePath))
      {
        DetailsBodyText.TextWrapping = TextWrapping.Wrap;
        DetailsBodyText.Text = StringTable.Get(1410806746) + FilePath + StringTable.Get(1410806727);
      }
      else
      {
        DetailsLabel.Visibility = Visibility.Visible;
        DetailsCloseButton.Visibility = Visibility.Visible;
        DetailsBodyText.TextWrapping = TextWrapping.Wrap;
        DetailsBodyText.Text = StringTable.Get(1410806746) + FilePath + StringTable.Get(1410806767);
        SessionState.StoreDirectory(FilePath);
      }
      ToolTipPopup.IsOpen = true;
      DimmerBorder.Opacity = 0.5;
    }

    /// <summary>
    /// Lets the user pick a folder in the Windows Forms dialog while the window is dimmed to half
    /// opacity. On OK the chosen path is shown in the error line in black and Next is enabled. Only
    /// OK and Cancel restore full opacity. The error line is made visible after every result, so
    /// after Cancel it shows whatever text it held before.
    /// </summary>
    private void BrowseFolder(object sender, RoutedEventArgs e)
    {
      DimmerBorder.Opacity = 0.5;
      FolderBrowserDialog folderDialog = new FolderBrowserDialog();
      System.Windows.Forms.DialogResult result = folderDialog.ShowDialog();
      if (result == System.Windows.Forms.DialogResult.OK)
      {
        ErrorText.Foreground = Brushes.Black;
        ErrorText.Text = folderDialog.SelectedPath;
        NextButton.IsEnabled = true;
        NextButton.Foreground = Brushes.Black;
        DimmerBorder.Opacity = 1.0;
      }
      if (result == System.Windows.Forms.DialogResult.Cancel)
        DimmerBorder.Opacity = 1.0;
      ErrorText.Visibility = Visibility.Visible;
    }

    /// <summary>
    /// Full reset of the window. It clears the input form, disables the six icons, hides the two
    /// bottom buttons, grays the three named tabs and selects tab index 1, hides the second tab's
    /// border and scrolls the expander area back to the top.
    /// </summary>
    private void ResetView(object sender, RoutedEventArgs e)
    {
      ResetInputState();
      IconImageOne.IsEnabled = false;
      IconImageTwo.IsEnabled = false;
      IconImageThree.IsEnabled = false;
      IconImageFour.IsEnabled = false;
      IconImageFive.IsEnabled = false;
      IconImageSix.IsEnabled = false;
      EighthButtonOne.Visibility = Visibility.Hidden;
      EighthButtonTwo.Visibility = Visibility.Hidden;
      DisableTabs();
      SecondTabBorder.Visibility = Visibility.Hidden;
      ExpanderScrollViewer.ScrollToTop();
      ExpanderBorderOne.Visibility = Visibility.Visible;
      ExpanderTextOne.Foreground = Brushes.Black;
      ExpanderTextOne.Text = StringTable.Get(1410806642);
    }

    /// <summary>
    /// Enables the three tabs matched by name and turns their text black. The counter follows the
    /// foreach position so Items[tabIndex] is the same tab as tabItem. Both this and DisableTabs finish
    /// by selecting the tab at index 1.
    /// </summary>
    private void EnableTabs()
    {
      int tabIndex = 0;
      foreach (TabItem tabItem in MainTabControl.Items)
      {
        // The foreach casts every item to TabItem, so the tab control's Items must hold only
        // TabItem objects or the cast throws.
        if (tabItem.Name == StringTable.Get(1410806198) || tabItem.Name == StringTable.Get(1410808899) || tabItem.Name == StringTable.Get(1410808951))
        {
          ((TabItem) MainTabControl.Items[tabIndex]).IsEnabled = true;
          ((TabItem) MainTabControl.Items[tabIndex]).Foreground = Brushes.Black;
        }
        ++tabIndex;
      }
      MainTabControl.SelectedIndex = 1;
    }

    /// <summary>
    /// Mirror of EnableTabs: the same three tabs, matched by the same names, are disabled and
    /// grayed. Tab index 1 is still selected afterwards whether or not it is one of them.
    /// </summary>
    private void DisableTabs()
    {
      int tabIndex = 0;
      foreach (TabItem tabItem in MainTabControl.Items)
      {
        if (tabItem.Name == StringTable.Get(1410806198) || tabItem.Name == StringTable.Get(1410808899) || tabItem.Name == StringTable.Get(1410808951))
        {
          ((TabItem) MainTabControl.Items[tabIndex]).IsEnabled = false;
          ((TabItem) MainTabControl.Items[tabIndex]).Foreground = Brushes.Gray;
        }
        ++tabIndex;
      }
      MainTabControl.SelectedIndex = 1;
    }

    /// <summary>
    /// Shared Checked handler for the option radios. The clicked radio's Content text is copied
    /// into ExpanderTextOne in bold, the expander is closed, and the area scrolls to the bottom.
    /// ResetInputState restores normal weight and the default text.
    /// </summary>
    private void OnOptionSelected(object sender, RoutedEventArgs e)
    {
      string content = ((System.Windows.Controls.RadioButton) sender).Content.ToString();
      ExpanderTextOne.Foreground = Brushes.Black;
      ExpanderTextOne.Text = content;
      ExpanderTextOne.FontWeight = FontWeights.Bold;
      ExpanderOne.IsExpanded = false;
      ExpanderScrollViewer.ScrollToBottom();
    }

    /// <summary>
    /// Writes one fixed hint in bold into ExpanderTextTwo and closes ExpanderTwo. ShowAlternateHint
    /// does the same with a second fixed text, and ResetInputState restores the default.
    /// </summary>
    private void ShowDefaultHint(object sender, RoutedEventArgs e)
    {
      ExpanderTextTwo.Text = StringTable.Get(1410803859);
      ExpanderTextTwo.FontWeight = FontWeights.Bold;
      ExpanderTwo.IsExpanded = false;
    }

    private void ShowAlternateHint(object sender, RoutedEventArgs e)
    {
      ExpanderTextTwo.Text = StringTable.Get(1410808933);
      ExpanderTextTwo.FontWeight = FontWeights.Bold;
      ExpanderTwo.IsExpanded = false;
    }

    /// <summary>
    /// Renames the session's selected entry. The new name and the old name are written to two
    /// columns of the first row matched by id, saved to XML, and the list is refreshed with the
    /// current search term.
    /// </summary>
    private void SaveEdit(object sender, RoutedEventArgs e)
    {
      string selectedId = SessionState.GetSelectedId();
      string newName = RenameNewNameTextBox.Text;
      string oldName = RenameOldNameTextBox.Text;
      string searchTerm = SessionState.GetSearchTerm();
      // A name of up to 25 characters is accepted, so 25 passes and 26 does not. On rejection the
      // OK button is hidden with Hidden, not Collapsed, so the layout keeps its space, and nothing
      // is written.
      if (RenameNewNameTextBox.Text.Length <= 25)
      {
        RenameOkButton.Visibility = Visibility.Collapsed;
        RenameLabel.Visibility = Visibility.Visible;
        DataRow[] dataRowArray = CatalogueTable.Select(StringTable.Get(1410807608) + selectedId + StringTable.Get(1410805605));
        dataRowArray[0][StringTable.Get(1410803909)] = newName;
        dataRowArray[0][StringTable.Get(1410805184)] = oldName;
        CatalogueTable.AcceptChanges();
        CatalogueTable.WriteXml(StringTable.Get(1410805153));
        RenameOkButton.Foreground = Brushes.Gray;
        RunSearch(searchTerm);
        return;
      }
      RenameOkButton.Visibility = Visibility.Hidden;
    }

    /// <summary>
    /// Drop handler for the first main tab button. The selected entry is moved into the category
    /// named by that button's content. The name column is set again, the category is stored both as
    /// text and in the form returned by ConfigHost.StringToBinary, and one more column is reset to
    /// 0. After the save, category colors are reset, the target group is highlighted and its
    /// entries are listed.
    /// </summary>
    private void AddItemOnDrop(object sender, DragEventArgs e)
    {
      string selectedId = SessionState.GetSelectedId();
      string selectedName = SessionState.GetSelectedName();
      HideDropTargets();
      string targetCategory = MainTabButtonOne.Content.ToString();
      string binaryContent = ConfigHost.StringToBinary(targetCategory);
      DataRow[] dataRowArray = CatalogueTable.Select(StringTable.Get(1410807608) + selectedId + StringTable.Get(1410805605));
      dataRowArray[0][StringTable.Get(1410803909)] = selectedName;
      dataRowArray[0][StringTable.Get(1410803958)] = binaryContent;
      dataRowArray[0][StringTable.Get(1410803942)] = targetCategory;
      dataRowArray[0][StringTable.Get(1410803859)] = 0;
      CatalogueTable.AcceptChanges();
      CatalogueTable.WriteXml(StringTable.Get(1410805153));
      ResetCategoryColors();
      SetGroupBackgrounds(targetCategory);
      RunSearch(targetCategory);
    }

    /// <summary>
    /// Same steps as AddItemOnDrop, but the target category is read from MainTabButtonTwo.
    /// </summary>
    private void AddSecondItemOnDrop(object sender, DragEventArgs e)
    {
      string selectedId = SessionState.GetSelectedId();
      string selectedName = SessionState.GetSelectedName();
      HideDropTargets();
      string targetCategory = MainTabButtonTwo.Content.ToString();
      string binaryContent = ConfigHost.StringToBinary(targetCategory);
      DataRow[] dataRowArray = CatalogueTable.Select(StringTable.Get(1410807608) + selectedId + StringTable.Get(1410805605));
      dataRowArray[0][StringTable.Get(1410803909)] = selectedName;
      dataRowArray[0][StringTable.Get(1410803958)] = binaryContent;
      dataRowArray[0][StringTable.Get(1410803942)] = targetCategory;
      dataRowArray[0][StringTable.Get(1410803859)] = 0;
      CatalogueTable.AcceptChanges();
      CatalogueTable.WriteXml(StringTable.Get(1410805153));
      ResetCategoryColors();
      SetGroupBackgrounds(targetCategory);
      RunSearch(targetCategory);
    }

    /// <summary>
    /// Same steps as AddItemOnDrop, but the target category is read from MainTabButtonThree.
    /// </summary>
    private void AddThirdItemOnDrop(object sender, DragEventArgs e)
    {
      string selectedId = SessionState.GetSelectedId();
      string selectedName = SessionState.GetSelectedName();
      HideDropTargets();
      string targetCategory = MainTabButtonThree.Content.ToString();
      string binaryContent = ConfigHost.StringToBinary(targetCategory);
      DataRow[] dataRowArray = CatalogueTable.Select(StringTable.Get(1410807608) + selectedId + StringTable.Get(1410805605));
      dataRowArray[0][StringTable.Get(1410803909)] = selectedName;
      dataRowArray[0][StringTable.Get(1410803958)] = binaryContent;
      dataRowArray[0][StringTable.Get(1410803942)] = targetCategory;
      dataRowArray[0][StringTable.Get(1410803859)] = 0;
      CatalogueTable.AcceptChanges();
      CatalogueTable.WriteXml(StringTable.Get(1410805153));
      ResetCategoryColors();
      SetGroupBackgrounds(targetCategory);
      RunSearch(targetCategory);
    }

    /// <summary>
    /// Hides the six action panels and eighteen action buttons used as drop targets. Hidden keeps
    /// their layout space, so the surrounding layout does not shift. It is called before each drop
    /// is handled and when a list item is selected.
    /// </summary>
    private void HideDropTargets()
    {
      ActionPanelOne.Visibility = Visibility.Hidden;
      ActionPanelTwo.Visibility = Visibility.Hidden;
      ActionPanelThree.Visibility = Visibility.Hidden;
      ActionPanelFour.Visibility = Visibility.Hidden;
      ActionPanelFive.Visibility = Visibility.Hidden;
      ActionPanelSix.Visibility = Visibility.Hidden;
      ActionButtonOne.Visibility = Visibility.Hidden;
      ActionButtonTwo.Visibility = Visibility.Hidden;
      ActionButtonThree.Visibility = Visibility.Hidden;
      ActionButtonSix.Visibility = Visibility.Hidden;
      ActionButtonFour.Visibility = Visibility.Hidden;
      ActionButtonFive.Visibility = Visibility.Hidden;
      ActionButtonNine.Visibility = Visibility.Hidden;
      ActionButtonSeven.Visibility = Visibility.Hidden;
      ActionButtonEight.Visibility = Visibility.Hidden;
      ActionButtonTwelve.Visibility = Visibility.Hidden;
      ActionButtonTen.Visibility = Visibility.Hidden;
      ActionButtonEleven.Visibility = Visibility.Hidden;
      ActionButtonFifteen.Visibility = Visibility.Hidden;
      ActionButtonThirteen.Visibility = Visibility.Hidden;
      ActionButtonFourteen.Visibility = Visibility.Hidden;
      ActionButtonSixteen.Visibility = Visibility.Hidden;
      ActionButtonSeventeen.Visibility = Visibility.Hidden;
      ActionButtonEighteen.Visibility = Visibility.Hidden;
    }

    /// <summary>
    /// Confirm button of the delete popup. The delete itself happens in DeleteSelectedEntry, which
    /// also closes the popup and undoes the dimming.
    /// </summary>
    private void OnDeleteClicked(object sender, RoutedEventArgs e)
    {
      DeleteSelectedEntry();
    }

    /// <summary>
    /// Deletes the session's selected entry by matching its rewritten id against the name column.
    /// The first matching row is used; when none matches, no row is deleted.
    /// </summary>
    private void DeleteSelectedEntry()
    {
      // This replacement goes the other way from the one in OpenSelectedItem. It turns the id back
      // into the form stored in the table before the linear search compares it.
      string SearchID = SessionState.GetSelectedId();
      if (SearchID.Contains(StringTable.Get(1410807553)))
        SearchID = SearchID.Replace(StringTable.Get(1410807553), StringTable.Get(1410805605));
      string searchTerm = SessionState.GetSearchTerm();
      int index = -1;
      for (int row = 0; row < CatalogueTable.Rows.Count; ++row)
      {
        if (CatalogueTable.Rows[row][StringTable.Get(1410805203)].ToString() == SearchID)
        {
          index = row;
          break;
        }
      }
      if (index >= 0)
        CatalogueTable.Rows[index].Delete();
      // AcceptChanges turns the Delete mark into removal from Rows before the table is written. It
      // runs even when no row matched, so the file is rewritten either way.
      CatalogueTable.AcceptChanges();
      CatalogueTable.WriteXml(StringTable.Get(1410805153));
      RenameNewNameTextBox.Text = string.Empty;
      // The following lines undo what HandleDropWithConfirm does when it opens the popup: the
      // icons are re-enabled, the bottom buttons shown, full opacity restored and the content
      // faded back in.
      DeletePopup.IsOpen = false;
      IconImageOne.IsEnabled = true;
      IconImageTwo.IsEnabled = true;
      IconImageThree.IsEnabled = true;
      IconImageFour.IsEnabled = true;
      IconImageFive.IsEnabled = true;
      IconImageSix.IsEnabled = true;
      EighthButtonOne.Visibility = Visibility.Visible;
      EighthButtonTwo.Visibility = Visibility.Visible;
      DimmerBorder.Opacity = 1.0;
      FadeIn();
      // The view is rebuilt with the stored search term: results first, then the filter, then
      // category colors with that term's group highlighted.
      RunSearch(searchTerm);
      ApplyFilter(searchTerm);
      ResetCategoryColors();
      SetGroupBackgrounds(searchTerm);
    }

    /// <summary>
    /// Drop handler for the delete target. The popup message is prepared with the entry's name in
    /// bold. If FourthTabCheckBoxFour is checked, the confirm popup opens, the icons and bottom
    /// buttons are disabled or hidden and the window is dimmed. Otherwise the entry is deleted at
    /// once.
    /// </summary>
    private void HandleDropWithConfirm(object sender, DragEventArgs e)
    {
      string selectedName = SessionState.GetSelectedName();
      DeleteMessageText.Text = string.Empty;
      DeleteMessageText.TextWrapping = TextWrapping.NoWrap;
      DeleteMessageText.Inlines.Add(new Bold(new Run(selectedName)));
      bool? isChecked = FourthTabCheckBoxFour.IsChecked;
      // The condition is true only when IsChecked is true. A null state from a three-state
      // checkbox counts as unchecked and deletes without asking.
      if (isChecked.GetValueOrDefault() && isChecked.HasValue)
      {
        DeletePopup.IsOpen = true;
        IconImageOne.IsEnabled = false;
        IconImageTwo.IsEnabled = false;
        IconImageThree.IsEnabled = false;
        IconImageFour.IsEnabled = false;
        IconImageFive.IsEnabled = false;
        IconImageSix.IsEnabled = false;
        EighthButtonOne.Visibility = Visibility.Hidden;
        EighthButtonTwo.Visibility = Visibility.Hidden;
        FadeOut();
        DimmerBorder.Opacity = 0.5;
        return;
      }
      DeleteSelectedEntry();
    }

    private void FocusInput(object sender, MouseEventArgs e) => NameFilterBox.Focus();

    /// <summary>
    /// The search box text is first stored in SessionState, and the filter is then applied with the
    /// term read back from SessionState, not directly from the box.
    /// </summary>
    private void OnSearchTextChanged(object sender, TextChangedEventArgs e)
    {
      SessionState.SetFilterText(SearchBox.Text);
      ApplyFilter(SessionState.GetSearchTerm());
    }

    /// <summary>
    /// The help window is modeless because Show is used, not ShowDialog. It is owned by this window
    /// so it opens centered over it, and it minimizes and closes along with it.
    /// </summary>
    private void ShowHelp(object sender, RoutedEventArgs e)
    {
      Help help = new Help();
      help.Owner = (Window) this;
      help.Height = 350.0;
      help.Width = 350.0;
      help.ShowInTaskbar = false;
      help.WindowStartupLocation = WindowStartupLocation.CenterOwner;
      help.Show();
    }

    /// <summary>
    /// Selects the list item under the mouse and reads a search string from it, then switches to
    /// results mode and runs search, filter and category display with that string. The string stays
    /// empty if nothing is selected.
    /// </summary>
    private void OnListSelectionChanged(object sender, MouseButtonEventArgs e)
    {
      string theSearchString = string.Empty;
      System.Windows.Controls.ListBox listBox = (System.Windows.Controls.ListBox) sender;
      SelectListItemAt(listBox, e.GetPosition(listBox));
      // With several selected items, the last one read wins.
      foreach (DataRowView selectedItem in ScanResultsList.SelectedItems)
      {
        // Results that came from a drop or a search carry the value in column 5, and other results
        // carry it in column 2. A failed read is swallowed and leaves the previous value, so the
        // continue statements change nothing.
        if (SessionState.ResultsFromDrop() || SessionState.ResultsFromSearch())
        {
          try
          {
            theSearchString = selectedItem[5].ToString();
            continue;
          }
          catch (Exception)
          {
            continue;
          }
        }
        else
        {
          try
          {
            theSearchString = selectedItem[2].ToString();
          }
          catch (Exception)
          {
          }
        }
      }
      this.ShowResultsMode();
      this.HideDropTargets();
      this.RunSearch(theSearchString);
      this.ApplyFilter(theSearchString);
      this.ShowCategoryFor(theSearchString);
    }

    /// <summary>
    /// Saves the options tab into the single options row and then shows what was saved. Each check
    /// box or radio is stored as 0 when checked and 1 otherwise, so 0 means on in this table.
    /// </summary>
    private void SaveOptionsAndReport(object sender, RoutedEventArgs e)
    {
      string rowId = string.Empty;
      string searchLocation = string.Empty;
      int checkBoxOneValue = 0;
      int checkBoxTwoValue = 0;
      int compactViewValue = 0;
      int radioTwoValue = 0;
      int radioThreeValue = 0;
      int checkBoxThreeValue = 0;
      int checkBoxFourValue = 0;
      int recurseValue = 0;
      int radioFourValue = 0;
      int radioFiveValue = 0;
      int radioSixValue = 0;
      rowId = StringTable.Get(1410805572);
      System.Windows.Controls.ComboBoxItem selectedItem = SortComboBox.SelectedItem as System.Windows.Controls.ComboBoxItem;
      // The selected sort item must be a ComboBoxItem whose content is a StackPanel with a
      // TextBlock as its second child. That TextBlock's text is saved as the search location.
      StackPanel itemPanel = selectedItem.Content as StackPanel;
      TextBlock itemText = itemPanel.Children[1] as TextBlock;
      searchLocation = itemText.Text;
      string text = FilterComboBox.Text;
      bool? checkBoxOneChecked = FourthTabCheckBoxOne.IsChecked;
      // The ternary is true only when IsChecked is true. Checked stores 0; unchecked or null
      // stores 1.
      if (!checkBoxOneChecked.GetValueOrDefault() ? false : checkBoxOneChecked.HasValue)
        checkBoxOneValue = 0;
      else
        checkBoxOneValue = 1;
      bool? checkBoxTwoChecked = FourthTabCheckBoxTwo.IsChecked;
      if (!checkBoxTwoChecked.GetValueOrDefault() ? false : checkBoxTwoChecked.HasValue)
        checkBoxTwoValue = 0;
      else
        checkBoxTwoValue = 1;
      bool? compactViewChecked = CompactViewRadio.IsChecked;
      if (!compactViewChecked.GetValueOrDefault() ? false : compactViewChecked.HasValue)
        compactViewValue = 0;
      else
        compactViewValue = 1;
      bool? radioTwoChecked = FourthTabRadioTwo.IsChecked;
      if (!radioTwoChecked.GetValueOrDefault() ? false : radioTwoChecked.HasValue)
        radioTwoValue = 0;
      else
        radioTwoValue = 1;
      bool? radioThreeChecked = FourthTabRadioThree.IsChecked;
      if (!radioThreeChecked.GetValueOrDefault() ? false : radioThreeChecked.HasValue)
        radioThreeValue = 0;
      else
        radioThreeValue = 1;
      bool? checkBoxThreeChecked = FourthTabCheckBoxThree.IsChecked;
      if (!checkBoxThreeChecked.GetValueOrDefault() ? false : checkBoxThreeChecked.HasValue)
        checkBoxThreeValue = 0;
      else
        checkBoxThreeValue = 1;
      bool? checkBoxFourChecked = FourthTabCheckBoxFour.IsChecked;
      if (!checkBoxFourChecked.GetValueOrDefault() ? false : checkBoxFourChecked.HasValue)
        checkBoxFourValue = 0;
      else
        checkBoxFourValue = 1;
      bool? recurseChecked = RecurseCheckBox.IsChecked;
      if (!recurseChecked.GetValueOrDefault() ? false : recurseChecked.HasValue)
        recurseValue = 0;
      else
        recurseValue = 1;
      // The three radios in this group share one encoding: the checked one gets 0 and the other
      // two get 1. For example, with FourthTabRadioFive checked, four=1, five=0, six=1. If none is
      // checked, all three stay at their starting 0.
      bool? radioFourChecked = FourthTabRadioFour.IsChecked;
      if (!radioFourChecked.GetValueOrDefault() ? false : radioFourChecked.HasValue)
      {
        radioFourValue = 0;
        radioFiveValue = 1;
        radioSixValue = 1;
      }
      bool? radioFiveChecked = FourthTabRadioFive.IsChecked;
      if (!radioFiveChecked.GetValueOrDefault() ? false : radioFiveChecked.HasValue)
      {
        radioFourValue = 1;
        radioFiveValue = 0;
        radioSixValue = 1;
      }
      bool? radioSixChecked = FourthTabRadioSix.IsChecked;
      if (!radioSixChecked.GetValueOrDefault() ? false : radioSixChecked.HasValue)
      {
        radioFourValue = 1;
        radioSixValue = 0;
        radioFiveValue = 1;
      }
      // The row is found by the fixed rowId and also gets that id written into its first column.
      // Only the first match is updated before OptionsTable is saved to its own XML file.
      DataRow[] dataRowArray = OptionsTable.Select(StringTable.Get(1410805622) + rowId + StringTable.Get(1410805605));
      dataRowArray[0][StringTable.Get(1410805533)] = rowId;
      dataRowArray[0][StringTable.Get(1410805520)] = searchLocation;
      dataRowArray[0][StringTable.Get(1410805504)] = text;
      dataRowArray[0][StringTable.Get(1410805553)] = checkBoxOneValue;
      dataRowArray[0][StringTable.Get(1410805538)] = checkBoxTwoValue;
      dataRowArray[0][StringTable.Get(1410805716)] = compactViewValue;
      dataRowArray[0][StringTable.Get(1410805700)] = radioTwoValue;
      dataRowArray[0][StringTable.Get(1410805744)] = radioThreeValue;
      dataRowArray[0][StringTable.Get(1410805662)] = recurseValue;
      dataRowArray[0][StringTable.Get(1410803845)] = radioFourValue;
      dataRowArray[0][StringTable.Get(1410805695)] = radioFiveValue;
      dataRowArray[0][StringTable.Get(1410803895)] = radioSixValue;
      dataRowArray[0][StringTable.Get(1410803807)] = checkBoxThreeValue;
      dataRowArray[0][StringTable.Get(1410803793)] = checkBoxFourValue;
      OptionsTable.AcceptChanges();
      OptionsTable.WriteXml(StringTable.Get(1410805464));
      // The arguments are positional: checkBoxThreeValue and checkBoxFourValue go to toFolder
      // and checkExe, so changing their order changes which popup line shows which option.
      this.ShowOptionsReport(searchLocation, FilterComboBox.Text, checkBoxOneValue, checkBoxTwoValue, compactViewValue, radioTwoValue, radioThreeValue, checkBoxThreeValue, checkBoxFourValue, recurseValue, radioFourValue, radioFiveValue, radioSixValue);
      // The fade storyboard starts after the report popup has been filled and opened.
      FadeStoryboard.Begin(this);
    }

    /// <summary>
    /// Fills and opens the options report popup. Line one is a bold heading, lines two and three
    /// show the location and filter text, and lines four to fourteen each pair a caption with the
    /// GetStatusText result for one flag. A status equal to one fixed table string is shown green
    /// and bold, and any other is red. The display order differs from the parameter order: after
    /// checkMultiple comes checkDoc, which receives recurseValue, and then toFolder and checkExe.
    /// </summary>
    private void ShowOptionsReport(
      string DirPath,
      string FileNameText,
      int nameSubText,
      int rdBtn_searchDataFileSize,
      int checkFileCreationDate,
      int checkFileModifiedDate,
      int checkMultiple,
      int toFolder,
      int checkExe,
      int checkDoc,
      int checkPDFToDoc,
      int checkPDF,
      int toHTMPath)
    {
      string nameSubTextStatus = this.GetStatusText(nameSubText);
      string searchDataFileSizeStatus = this.GetStatusText(rdBtn_searchDataFileSize);
      string fileCreationDateStatus = this.GetStatusText(checkFileCreationDate);
      string fileModifiedDateStatus = this.GetStatusText(checkFileModifiedDate);
      string multipleStatus = this.GetStatusText(checkMultiple);
      string toFolderStatus = this.GetStatusText(toFolder);
      string exeStatus = this.GetStatusText(checkExe);
      string docStatus = this.GetStatusText(checkDoc);
      string pdfToDocStatus = this.GetStatusText(checkPDFToDoc);
      string pdfStatus = this.GetStatusText(checkPDF);
      string htmPathStatus = this.GetStatusText(toHTMPath);
      // Setting each Text to empty clears the inlines from an earlier report, so reopening the
      // popup does not append a second copy.
      FourthTabPopupTextOne.Text = string.Empty;
      FourthTabPopupTextTwo.Text = string.Empty;
      FourthTabPopupTextThree.Text = string.Empty;
      FourthTabPopupTextFour.Text = string.Empty;
      FourthTabPopupTextFive.Text = string.Empty;
      FourthTabPopupTextSix.Text = string.Empty;
      FourthTabPopupTextSeven.Text = string.Empty;
      FourthTabPopupTextEight.Text = string.Empty;
      FourthTabPopupTextNine.Text = string.Empty;
      FourthTabPopupTextTen.Text = string.Empty;
      FourthTabPopupTextEleven.Text = string.Empty;
      FourthTabPopupTextTwelve.Text = string.Empty;
      FourthTabPopupTextThirteen.Text = string.Empty;
      FourthTabPopupTextFourteen.Text = string.Empty;
      FourthTabPopupTextOne.TextWrapping = TextWrapping.NoWrap;
      FourthTabPopupTextOne.Inlines.Add(new Bold(new Run(StringTable.Get(1410803879))));
      FourthTabPopupTextTwo.Inlines.Add(new Run(StringTable.Get(1410807806)));
      FourthTabPopupTextTwo.Inlines.Add(new Bold(new Run(DirPath)));
      FourthTabPopupTextThree.Inlines.Add(new Run(StringTable.Get(1410807787)));
      FourthTabPopupTextThree.Inlines.Add(new Bold(new Run(FileNameText)));
      Run lineFourCaption = new Run(StringTable.Get(1410808866));
      Run lineFourValue = new Run(nameSubTextStatus);
      if (nameSubTextStatus == StringTable.Get(1410809027))
      {
        lineFourValue.Foreground = Brushes.Green;
        lineFourValue.FontWeight = FontWeights.Bold;
      }
      else
        lineFourValue.Foreground = Brushes.Red;
      FourthTabPopupTextFour.Inlines.Add(lineFourCaption);
      FourthTabPopupTextFour.Inlines.Add(lineFourValue);
      Run lineFiveCaption = new Run(StringTable.Get(1410809082));
      Run lineFiveValue = new Run(searchDataFileSizeStatus);
      if (searchDataFileSizeStatus == StringTable.Get(1410809027))
      {
        lineFiveValue.Foreground = Brushes.Green;
        lineFiveValue.FontWeight = FontWeights.Bold;
      }
      else
        lineFiveValue.Foreground = Brushes.Red;
      FourthTabPopupTextFive.Inlines.Add(lineFiveCaption);
      FourthTabPopupTextFive.Inlines.Add(lineFiveValue);
      Run lineSixCaption = new Run(StringTable.Get(1410808983));
      Run lineSixValue = new Run(fileCreationDateStatus);
      if (fileCreationDateStatus == StringTable.Get(1410809027))
      {
        lineSixValue.Foreground = Brushes.Green;
        lineSixValue.FontWeight = FontWeights.Bold;
      }
      else
        lineSixValue.Foreground = Brushes.Red;
      FourthTabPopupTextSix.Inlines.Add(lineSixCaption);
      FourthTabPopupTextSix.Inlines.Add(lineSixValue);
      Run lineSevenCaption = new Run(StringTable.Get(1410809016));
      Run lineSevenValue = new Run(fileModifiedDateStatus);
      if (fileModifiedDateStatus == StringTable.Get(1410809027))
      {
        lineSevenValue.Foreground = Brushes.Green;
        lineSevenValue.FontWeight = FontWeights.Bold;
      }
      else
        lineSevenValue.Foreground = Brushes.Red;
      FourthTabPopupTextSeven.Inlines.Add(lineSevenCaption);
      FourthTabPopupTextSeven.Inlines.Add(lineSevenValue);
      Run lineEightCaption = new Run(StringTable.Get(1410809179));
      Run lineEightValue = new Run(multipleStatus);
      if (multipleStatus == StringTable.Get(1410809027))
      {
        lineEightValue.Foreground = Brushes.Green;
        lineEightValue.FontWeight = FontWeights.Bold;
      }
      else
        lineEightValue.Foreground = Brushes.Red;
      FourthTabPopupTextEight.Inlines.Add(lineEightCaption);
      FourthTabPopupTextEight.Inlines.Add(lineEightValue);
      Run lineNineCaption = new Run(StringTable.Get(1410809213));
      Run lineNineValue = new Run(docStatus);
      if (docStatus == StringTable.Get(1410809027))
      {
        lineNineValue.Foreground = Brushes.Green;
        lineNineValue.FontWeight = FontWeights.Bold;
      }
      else
        lineNineValue.Foreground = Brushes.Red;
      FourthTabPopupTextNine.Inlines.Add(lineNineCaption);
      FourthTabPopupTextNine.Inlines.Add(lineNineValue);
      Run lineTenCaption = new Run(StringTable.Get(1410809119));
      Run lineTenValue = new Run(toFolderStatus);
      if (toFolderStatus == StringTable.Get(1410809027))
      {
        lineTenValue.Foreground = Brushes.Green;
        lineTenValue.FontWeight = FontWeights.Bold;
      }
      else
        lineTenValue.Foreground = Brushes.Red;
      FourthTabPopupTextTen.Inlines.Add(lineTenCaption);
      FourthTabPopupTextTen.Inlines.Add(lineTenValue);
      Run lineElevenCaption = new Run(StringTable.Get(1410809097));
      Run lineElevenValue = new Run(exeStatus);
      if (exeStatus == StringTable.Get(1410809027))
      {
        lineElevenValue.Foreground = Brushes.Green;
        lineElevenValue.FontWeight = FontWeights.Bold;
      }
      else
        lineElevenValue.Foreground = Brushes.Red;
      FourthTabPopupTextEleven.Inlines.Add(lineElevenCaption);
      FourthTabPopupTextEleven.Inlines.Add(lineElevenValue);
      Run lineTwelveCaption = new Run(StringTable.Get(1410809138));
      Run lineTwelveValue = new Run(pdfToDocStatus);
      if (pdfToDocStatus == StringTable.Get(1410809027))
      {
        lineTwelveValue.Foreground = Brushes.Green;
        lineTwelveValue.FontWeight = FontWeights.Bold;
      }
      else
        lineTwelveValue.Foreground = Brushes.Red;
      FourthTabPopupTextTwelve.Inlines.Add(lineTwelveCaption);
      FourthTabPopupTextTwelve.Inlines.Add(lineTwelveValue);
      Run lineThirteenCaption = new Run(StringTable.Get(1410809311));
      Run lineThirteenValue = new Run(pdfStatus);
      if (pdfStatus == StringTable.Get(1410809027))
      {
        lineThirteenValue.Foreground = Brushes.Green;
        lineThirteenValue.FontWeight = FontWeights.Bold;
      }
      else
        lineThirteenValue.Foreground = Brushes.Red;
      FourthTabPopupTextThirteen.Inlines.Add(lineThirteenCaption);
      FourthTabPopupTextThirteen.Inlines.Add(lineThirteenValue);
      Run lineFourteenCaption = new Run(StringTable.Get(1410809290));
      Run lineFourteenValue = new Run(htmPathStatus);
      if (htmPathStatus == StringTable.Get(1410809027))
      {
        lineFourteenValue.Foreground = Brushes.Green;
        lineFourteenValue.FontWeight = FontWeights.Bold;
      }
      else
        lineFourteenValue.Foreground = Brushes.Red;
      FourthTabPopupTextFourteen.Inlines.Add(lineFourteenCaption);
      FourthTabPopupTextFourteen.Inlines.Add(lineFourteenValue);
      // After the popup opens, the content fades out and the two bottom buttons are hidden.
      FourthTabPopup.IsOpen = true;
      this.FadeOut();
      EighthButtonOne.Visibility = Visibility.Hidden;
      EighthButtonTwo.Visibility = Visibility.Hidden;
    }
  }
}
