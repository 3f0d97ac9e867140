namespace Concord;

public sealed partial class Window1 : System.Windows.Window, System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector
{
    private void BuildResultSchema()
    {
        // START - Create columns in data table CatalogueTable
        CatalogueTable.Columns.Add(StringTable.mn(1410803918), typeof(int));
        CatalogueTable.Columns.Add(StringTable.mn(1410803909), typeof(string));
        CatalogueTable.Columns.Add(StringTable.mn(1410803958), typeof(string));
        CatalogueTable.Columns.Add(StringTable.mn(1410803942), typeof(string));
        CatalogueTable.Columns.Add(StringTable.mn(1410805203), typeof(string));
        CatalogueTable.Columns.Add(StringTable.mn(1410805137), typeof(string));
        CatalogueTable.Columns.Add(StringTable.mn(1410805184), typeof(string));
        CatalogueTable.Columns.Add(StringTable.mn(1410803859), typeof(int));
        CatalogueTable.Columns.Add(StringTable.mn(1410805538), typeof(int));
        // STOP - Create columns in data table CatalogueTable
    }

    private void LoadSettings()
    {
        if (System.IO.File.Exists(StringTable.mn(1410805464)))
        {
            bool isValid = IsXmlWellFormed(StringTable.mn(1410805464));
            if (!isValid)
            {
                RecreateDefaultSettings();
            }
        }
        else
        {
            RecreateDefaultSettings();
        }
    }

    private void CreateDefaultSettings()
    {
        // START - Create columns in data table OptionsTable
        OptionsTable.Columns.Add(StringTable.mn(1410805533), typeof(string));
        OptionsTable.Columns.Add(StringTable.mn(1410805520), typeof(string));
        OptionsTable.Columns.Add(StringTable.mn(1410805504), typeof(string));
        OptionsTable.Columns.Add(StringTable.mn(1410805553), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410805538), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410805716), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410805700), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410805744), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410805662), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410803845), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410805695), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410803895), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410803776), typeof(float));
        OptionsTable.Columns.Add(StringTable.mn(1410803822), typeof(float));
        OptionsTable.Columns.Add(StringTable.mn(1410803741), typeof(float));
        OptionsTable.Columns.Add(StringTable.mn(1410803807), typeof(int));
        OptionsTable.Columns.Add(StringTable.mn(1410803793), typeof(int));
        OptionsTable.TableName = StringTable.mn(1410803879);
        // STOP - Create columns in data table OptionsTable

        // START - Add default options to data table OptionsTable
        System.Data.DataRow row = OptionsTable.NewRow();
        row[StringTable.mn(1410805533)] = StringTable.mn(1410805572);
        row[StringTable.mn(1410805520)] = StringTable.mn(1410803033);
        row[StringTable.mn(1410805504)] = StringTable.mn(1410802942);
        row[StringTable.mn(1410805553)] = 0;
        row[StringTable.mn(1410805538)] = 0;
        row[StringTable.mn(1410805716)] = 1;
        row[StringTable.mn(1410805700)] = 0;
        row[StringTable.mn(1410805744)] = 1;
        row[StringTable.mn(1410805662)] = 0;
        row[StringTable.mn(1410803845)] = 0;
        row[StringTable.mn(1410805695)] = 1;
        row[StringTable.mn(1410803895)] = 1;
        row[StringTable.mn(1410803776)] = 1;
        row[StringTable.mn(1410803822)] = 1;
        row[StringTable.mn(1410803741)] = 1;
        row[StringTable.mn(1410803807)] = 1;
        row[StringTable.mn(1410803793)] = 1;
        OptionsTable.Rows.Add(row);
        // STOP - Add default options to data table OptionsTable

        OptionsTable.WriteXml(StringTable.mn(1410805464));
    }

    private void ShowStatusMessage(bool firstMode, bool secondMode)
    {
        ContextTitleText.Text = string.Empty;
        ContextSubtitleText.Text = string.Empty;

        if (firstMode && !secondMode)
        {
            ContextTitleText.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410804056)));
            ContextTitleText.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(StringTable.mn(1410804075))));
            ContextSubtitleText.TextWrapping = System.Windows.TextWrapping.Wrap;
            ContextSubtitleText.Text = StringTable.mn(1410803993);
            ContextInfoText.Text = StringTable.mn(1410804170);
        }

        if (!firstMode)
        {
            if (secondMode)
            {
                ContextTitleText.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410804056)));
                ContextTitleText.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(StringTable.mn(1410804117))));
                ContextSubtitleText.TextWrapping = System.Windows.TextWrapping.Wrap;
                ContextSubtitleText.Text = StringTable.mn(1410804098);
                ContextInfoText.Text = StringTable.mn(1410804338);
            }
        }

        if (firstMode)
        {
            if (secondMode)
            {
                ContextTitleText.TextWrapping = System.Windows.TextWrapping.Wrap;
                ContextTitleText.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410804283)));
                ContextTitleText.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(StringTable.mn(1410804075))));
                ContextTitleText.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410804261)));
                ContextTitleText.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(StringTable.mn(1410804117))));
                ContextSubtitleText.TextWrapping = System.Windows.TextWrapping.Wrap;
                ContextSubtitleText.Text = StringTable.mn(1410804441);
                ContextInfoText.TextWrapping = System.Windows.TextWrapping.Wrap;
                ContextInfoText.Text = StringTable.mn(1410804375);
            }
        }

        ContextPopup.IsOpen = true;
        DimmerBorder.Opacity = 0.5;
    }

    private void RunSearch(string filter)
    {
        SearchBox.Focus();
        string server = string.Empty;
        server = AppState.Server();
        ItemCache.ClearEntry();
        CatalogueTable.Clear();
        try
        {
            CatalogueTable = DataTableHelpers.LoadCatalogue();
        }
        catch (System.Exception)
        {
        }

        // Keep only 5 rows in the CatalogueTable table
        if (!IsLoaded)
        {
            System.Data.DataTable topRows = CatalogueTable.Clone();
            if (CatalogueTable.Rows.Count >= 5)
            {
                for (int index = 0; index < 5; index++)
                {
                    System.Data.DataRow row = topRows.NewRow();
                    row.ItemArray = CatalogueTable.Rows[index].ItemArray;
                    topRows.Rows.Add(row);
                }
                CatalogueTable.Clear();

                CatalogueTable = topRows;
            }
        }

        if (CatalogueTable.Rows.Count > 0)
        {
            if (AppSettings.ServerFilter())
            {
                ApplyFilter(server);
            }

            if (!AppSettings.ServerFilter())
            {
                ApplyFilter(filter);
            }
        }
    }

    private void ShowResultsView()
    {
        ActionPanelOne.Visibility = System.Windows.Visibility.Hidden;
        ActionPanelTwo.Visibility = System.Windows.Visibility.Hidden;
        ActionPanelThree.Visibility = System.Windows.Visibility.Hidden;
        ActionPanelFour.Visibility = System.Windows.Visibility.Hidden;
        ActionPanelFive.Visibility = System.Windows.Visibility.Hidden;
        ActionPanelSix.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonOne.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonTwo.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonThree.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonSix.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonFour.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonFive.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonNine.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonSeven.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonEight.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonTwelve.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonTen.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonEleven.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonFifteen.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonThirteen.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonFourteen.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonSixteen.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonSeventeen.Visibility = System.Windows.Visibility.Hidden;
        ActionButtonEighteen.Visibility = System.Windows.Visibility.Hidden;

        ResultsList.Visibility = System.Windows.Visibility.Hidden;
        ImageBorderLeft.Visibility = System.Windows.Visibility.Hidden;
        FooterBorder.Visibility = System.Windows.Visibility.Hidden;
        HeaderBorder.Visibility = System.Windows.Visibility.Hidden;
        FooterPanel.Visibility = System.Windows.Visibility.Hidden;
        DimmerBorder.Width = 510;
        MainTabControl.Visibility = System.Windows.Visibility.Visible;
        EighthButtonOne.Visibility = System.Windows.Visibility.Visible;
        EighthButtonTwo.Visibility = System.Windows.Visibility.Visible;
        BottomBorder.Visibility = System.Windows.Visibility.Visible;
        DriveList.ItemsSource = null;
        FileListTwo.ItemsSource = null;
        NameFilterBox.Focus();
    }

    private void OnCategoryOneClick(object sender, System.Windows.Input.MouseEventArgs e)
    {
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == true && pinned.HasValue)
        {
            return;
        }

        if (MainTabControl.Visibility == System.Windows.Visibility.Hidden)
        {
            ActionPanelOne.Visibility = System.Windows.Visibility.Visible;
            ActionPanelTwo.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelThree.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFour.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFive.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelSix.Visibility = System.Windows.Visibility.Hidden;
            ShowCategoryOne();
        }

        ResetCategoryColors();
        SelectFirstGroup();
    }

    private void OnCategoryTwoClick(object sender, System.Windows.Input.MouseEventArgs e)
    {
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == true && pinned.HasValue)
        {
            return;
        }

        if (MainTabControl.Visibility == System.Windows.Visibility.Hidden)
        {
            ActionPanelOne.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelTwo.Visibility = System.Windows.Visibility.Visible;
            ActionPanelThree.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFour.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFive.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelSix.Visibility = System.Windows.Visibility.Hidden;
            ShowCategoryTwo();
        }

        ResetCategoryColors();
        SelectSecondGroup();
    }

    private void OnCategoryThreeClick(object sender, System.Windows.Input.MouseEventArgs e)
    {
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == true && pinned.HasValue)
        {
            return;
        }

        if (MainTabControl.Visibility == System.Windows.Visibility.Hidden)
        {
            ActionPanelOne.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelTwo.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelThree.Visibility = System.Windows.Visibility.Visible;
            ActionPanelFour.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFive.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelSix.Visibility = System.Windows.Visibility.Hidden;
            ShowCategoryThree();
        }

        ResetCategoryColors();
        SelectThirdGroup();
    }

    private void OnCategoryFourClick(object sender, System.Windows.Input.MouseEventArgs e)
    {
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == true && pinned.HasValue)
        {
            return;
        }

        if (MainTabControl.Visibility == System.Windows.Visibility.Hidden)
        {
            ActionPanelOne.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelTwo.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelThree.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFour.Visibility = System.Windows.Visibility.Visible;
            ActionPanelFive.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelSix.Visibility = System.Windows.Visibility.Hidden;
            ShowCategoryFour();
        }

        ResetCategoryColors();
        SelectFourthGroup();
    }

    private void OnCategoryFiveClick(object sender, System.Windows.Input.MouseEventArgs e)
    {
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == true && pinned.HasValue)
        {
            return;
        }

        if (MainTabControl.Visibility == System.Windows.Visibility.Hidden)
        {
            ActionPanelOne.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelTwo.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelThree.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFour.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFive.Visibility = System.Windows.Visibility.Visible;
            ActionPanelSix.Visibility = System.Windows.Visibility.Hidden;
            ShowCategoryFive();
        }

        ResetCategoryColors();
        SelectFifthGroup();
    }

    private void OnCategorySixClick(object sender, System.Windows.Input.MouseEventArgs e)
    {
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == true && pinned.HasValue)
        {
            return;
        }

        if (MainTabControl.Visibility == System.Windows.Visibility.Hidden)
        {
            ActionPanelOne.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelTwo.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelThree.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFour.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelFive.Visibility = System.Windows.Visibility.Hidden;
            ActionPanelSix.Visibility = System.Windows.Visibility.Visible;
            ShowCategorySix();
        }

        ResetCategoryColors();
        SelectSixthGroup();
    }

    private void OnWindowClosing(object sender, System.Windows.RoutedEventArgs e)
    {
        // START - Write all the changes of tables CatalogueTable and OptionsTable to XML files
        if (System.IO.File.Exists(StringTable.mn(1410805252)))
        {
            CatalogueTable.TableName = StringTable.mn(1410804562);
            CatalogueTable.WriteXml(StringTable.mn(1410805252));
        }
        if (System.IO.File.Exists(StringTable.mn(1410805486)))
        {
            OptionsTable.TableName = StringTable.mn(1410803879);
            OptionsTable.WriteXml(StringTable.mn(1410805486));
        }
        // STOP - Write all the changes of tables CatalogueTable and OptionsTable to XML files

        Close();
    }

    private void OnSearchButtonClick(object sender, System.Windows.RoutedEventArgs e)
    {
        ApplyFilterName();
    }

    private void OnResultsButtonClick(object sender, System.Windows.RoutedEventArgs e)
    {
        ShowResultsMode();
    }

    private void ShowResultsMode()
    {
        // START - Hide elements that have to be hidden
        EighthButtonOne.Visibility = System.Windows.Visibility.Hidden;
        EighthButtonTwo.Visibility = System.Windows.Visibility.Hidden;
        MainTabControl.Visibility = System.Windows.Visibility.Hidden;
        // STOP - Hide elements that have to be hidden

        DimmerBorder.Width = 371;
        FooterBorder.Visibility = System.Windows.Visibility.Visible;
        HeaderBorder.Visibility = System.Windows.Visibility.Visible;
        ImageBorderLeft.Visibility = System.Windows.Visibility.Visible;
        ResultsList.Visibility = System.Windows.Visibility.Visible;
        FooterPanel.Visibility = System.Windows.Visibility.Visible;

        bool? compactView = CompactViewRadio.IsChecked;
        if (compactView.GetValueOrDefault() == true && compactView.HasValue)
        {
            ResultsList.Height = 368;
            ResultsList.SetValue(System.Windows.Controls.ScrollViewer.VerticalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Hidden);
            ResultsList.SetValue(System.Windows.Controls.ScrollViewer.HorizontalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Hidden);
            ResultsList.ItemsSource = null;
        }
        else
        {
            ResultsList.Height = 380;
            ResultsList.SetValue(System.Windows.Controls.ScrollViewer.VerticalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Visible);
            ResultsList.SetValue(System.Windows.Controls.ScrollViewer.HorizontalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Hidden);
            DriveList.ItemsSource = null;
            FileListTwo.ItemsSource = null;
            ResultsList.ItemsSource = null;
        }

        HideDropTargets();
        RunSearch(AppSettings.CurrentCategory());
        bool? pinned = PinCheckBox.IsChecked;
        if (pinned.GetValueOrDefault() == false && pinned.HasValue)
        {
            ShowCategoryFor(AppSettings.CurrentCategory());
        }
    }

    private void ShowCategoryFor(string name)
    {
        int index = -1;
        if (name != null)
        {
            if (ResourceTables.ShowCategoryIndex == null)
            {
                System.Collections.Generic.Dictionary<string, int> names = new System.Collections.Generic.Dictionary<string, int>(18);
                names.Add(StringTable.mn(1410802779), 0);
                names.Add(StringTable.mn(1410802767), 1);
                names.Add(StringTable.mn(1410802755), 2);
                names.Add(StringTable.mn(1410802785), 3);
                names.Add(StringTable.mn(1410802807), 4);
                names.Add(StringTable.mn(1410802796), 5);
                names.Add(StringTable.mn(1410802706), 6);
                names.Add(StringTable.mn(1410802694), 7);
                names.Add(StringTable.mn(1410802746), 8);
                names.Add(StringTable.mn(1410802735), 9);
                names.Add(StringTable.mn(1410802910), 10);
                names.Add(StringTable.mn(1410802893), 11);
                names.Add(StringTable.mn(1410802942), 12);
                names.Add(StringTable.mn(1410802926), 13);
                names.Add(StringTable.mn(1410802912), 14);
                names.Add(StringTable.mn(1410802833), 15);
                names.Add(StringTable.mn(1410802822), 16);
                names.Add(StringTable.mn(1410802871), 17);
                ResourceTables.ShowCategoryIndex = names;
            }

            if (!ResourceTables.ShowCategoryIndex.TryGetValue(name, out index))
            {
                index = -1;
            }
        }

        switch (index)
        {
            case 0:
            case 1:
            case 2:
                ShowCategoryOne();
                ResetCategoryColors();
                HighlightCategory(name);
                break;
            case 3:
            case 4:
            case 5:
                ShowCategoryTwo();
                ResetCategoryColors();
                HighlightCategory(name);
                break;
            case 6:
            case 7:
            case 8:
                ShowCategoryThree();
                ResetCategoryColors();
                HighlightCategory(name);
                break;
            case 9:
            case 10:
            case 11:
                ShowCategoryFour();
                ResetCategoryColors();
                HighlightCategory(name);
                break;
            case 12:
            case 13:
            case 14:
                ShowCategoryFive();
                ResetCategoryColors();
                HighlightCategory(name);
                break;
            case 15:
            case 16:
            case 17:
                ShowCategorySix();
                ResetCategoryColors();
                HighlightCategory(name);
                break;
            default:
                ApplyFilter(name);
                break;
        }
    }

    private void ShowCategoryOne()
    {
        ActionPanelOne.Visibility = System.Windows.Visibility.Visible;
        ActionButtonOne.Visibility = System.Windows.Visibility.Visible;
        ActionButtonTwo.Visibility = System.Windows.Visibility.Visible;
        ActionButtonThree.Visibility = System.Windows.Visibility.Visible;
    }

    private void ShowCategoryTwo()
    {
        ActionPanelTwo.Visibility = System.Windows.Visibility.Visible;
        ActionButtonSix.Visibility = System.Windows.Visibility.Visible;
        ActionButtonFour.Visibility = System.Windows.Visibility.Visible;
        ActionButtonFive.Visibility = System.Windows.Visibility.Visible;
    }

    private void ShowCategoryThree()
    {
        ActionPanelThree.Visibility = System.Windows.Visibility.Visible;
        ActionButtonNine.Visibility = System.Windows.Visibility.Visible;
        ActionButtonSeven.Visibility = System.Windows.Visibility.Visible;
        ActionButtonEight.Visibility = System.Windows.Visibility.Visible;
    }

    private void ShowCategoryFour()
    {
        ActionPanelFour.Visibility = System.Windows.Visibility.Visible;
        ActionButtonTwelve.Visibility = System.Windows.Visibility.Visible;
        ActionButtonTen.Visibility = System.Windows.Visibility.Visible;
        ActionButtonEleven.Visibility = System.Windows.Visibility.Visible;
    }

    private void ShowCategoryFive()
    {
        ActionPanelFive.Visibility = System.Windows.Visibility.Visible;
        ActionButtonFifteen.Visibility = System.Windows.Visibility.Visible;
        ActionButtonThirteen.Visibility = System.Windows.Visibility.Visible;
        ActionButtonFourteen.Visibility = System.Windows.Visibility.Visible;
    }

    private void ShowCategorySix()
    {
        ActionPanelSix.Visibility = System.Windows.Visibility.Visible;
        ActionButtonSixteen.Visibility = System.Windows.Visibility.Visible;
        ActionButtonSeventeen.Visibility = System.Windows.Visibility.Visible;
        ActionButtonEighteen.Visibility = System.Windows.Visibility.Visible;
    }

    // Get the service pack name.
    public static string GetWindowsServicePack()
    {
        Window1.OSVERSIONINFO osVersionInfo;
        osVersionInfo = default(Window1.OSVERSIONINFO);
        osVersionInfo.dwOSVersionInfoSize = System.Runtime.InteropServices.Marshal.SizeOf(typeof(Window1.OSVERSIONINFO));
        GetVersionEx(ref osVersionInfo);

        if (osVersionInfo.szCSDVersion == string.Empty)
        {
            return StringTable.mn(1410804551);
        }
        else
        {
            return osVersionInfo.szCSDVersion;
        }
    }

    private void ValidateSearchInput(object sender, System.Windows.RoutedEventArgs e)
    {
        bool isValid = false;
        isValid = (ErrorText.Text != StringTable.mn(1410804583));

        if (!isValid)
        {
            ErrorText.Foreground = System.Windows.Media.Brushes.Red;
            ErrorText.Visibility = System.Windows.Visibility.Visible;
            ErrorText.Text = StringTable.mn(1410804492);
            NextButton.IsEnabled = false;
            NextButton.Foreground = System.Windows.Media.Brushes.Gray;
        }

        if (isValid)
        {
            CancelButton.Visibility = System.Windows.Visibility.Collapsed;
            NextButton.IsEnabled = true;
            NextButton.Foreground = System.Windows.Media.Brushes.Black;
            ScanPauseButton.IsEnabled = true;
            ScanPauseButton.Foreground = System.Windows.Media.Brushes.Black;
            ScanLabelOne.Visibility = System.Windows.Visibility.Visible;
            ScanLabelOne.Foreground = System.Windows.Media.Brushes.Black;
            ScanLabelOne.Content = StringTable.mn(1410804525);
            StartSearch();
        }
    }

    // Search files and alternate stream
    private void StartSearch()
    {
        NextButton.IsEnabled = false;
        NextButton.Foreground = System.Windows.Media.Brushes.Gray;
        AppSettings.DropImport(false);
        AppSettings.SearchImport(true);

        ScanProgressBar.Visibility = System.Windows.Visibility.Visible;
        ScanProgressBar.IsIndeterminate = true;
        ScanPauseButton.Visibility = System.Windows.Visibility.Visible;

        // Clean results
        AppSettings.FoundPaths().Clear();

        // START - Check what to search and set additional conditions for search
        MessageLog.NamePart(string.Empty);
        MessageLog.NamePart(NameFilterBox.Text.Trim());

        MessageLog.SearchFolder(string.Empty);
        MessageLog.SearchFolder(ErrorText.Text);

        MessageLog.ExtensionPatterns(string.Empty);

        // Set a file extension
        System.Windows.Controls.ComboBoxItem selectedItem = LocationCombo.SelectedItem as System.Windows.Controls.ComboBoxItem;
        System.Windows.Controls.StackPanel panel = selectedItem.Content as System.Windows.Controls.StackPanel;
        System.Windows.Controls.TextBlock label = panel.Children[1] as System.Windows.Controls.TextBlock;
        MessageLog.ExtensionPatterns(FileHelpers.GetCodeDescription(label.Text));

        // STOP - Check what to search and set additional conditions for search

        // Cancel search if the selected directory doesn't exist
        if (!System.IO.Directory.Exists(MessageLog.SearchFolder()))
        {
            NextButton.IsEnabled = true;
            NextButton.Foreground = System.Windows.Media.Brushes.Black;
            ScanProgressBar.IsIndeterminate = false;
            ScanProgressBar.Visibility = System.Windows.Visibility.Hidden;
            ScanPauseButton.Visibility = System.Windows.Visibility.Collapsed;
            return;
        }

        // Check if to search directories as well
        bool? includeSubfolders = IncludeSubfoldersCheck.IsChecked;
        if (includeSubfolders.GetValueOrDefault() == true && includeSubfolders.HasValue)
        {
            MessageLog.IncludeSubfolders(true);
        }
        else
        {
            MessageLog.IncludeSubfolders(false);
        }
        if (label.Text == StringTable.mn(1410804677))
        {
            MessageLog.IncludeSubfolders(true);
        }

        if (FileWorker.IsBusy != true)
        {
            FileWorker.RunWorkerAsync();
        }
    }

    private void DoSearchWork(object sender, System.ComponentModel.DoWorkEventArgs e)
    {
        // START - Stop background search if the worker is asked to cancel
        string pattern = string.Empty;
        string name = string.Empty;

        string extensions = MessageLog.ExtensionPatterns();
        if (MessageLog.TypedExtension() != string.Empty)
        {
            extensions = MessageLog.TypedExtension();
        }

        // Split multiple extensions, e.g. *zip,*exe to *zip; *exe
        string[] parts = extensions.Split(new char[] { ',' });

        // Collect patterns in collection
        System.Collections.Generic.List<string> patterns = new System.Collections.Generic.List<string>();

        foreach (string part in parts)
        {
            string trimmed = part.Trim();
            if (trimmed != string.Empty)
            {
                if (MessageLog.TypedExtension() != string.Empty)
                {
                    patterns.Add(StringTable.mn(1410804728) + trimmed);
                }
                else
                {
                    patterns.Add(trimmed);
                }
            }
        }

        MessageLog.ExtensionPatterns(string.Empty);

        // Loop through collection
        for (int index = 0; index < patterns.Count; index++)
        {
            pattern = patterns[index].ToString();

            if (!MessageLog.IncludeSubfolders())
            {
                // Search for files in the selected directory
                try
                {

                    foreach (string file in System.IO.Directory.GetFiles(MessageLog.SearchFolder(), pattern, System.IO.SearchOption.TopDirectoryOnly))
                    {
                        System.Threading.Thread.Sleep(200);

                        if (FileWorker.CancellationPending)
                        {
                            e.Cancel = true;
                            return;
                        }

                        if (MessageLog.NamePart().Length > 0)
                        {
                            name = System.IO.Path.GetFileNameWithoutExtension(file);
                            if (name.ToUpper().Contains(MessageLog.NamePart().ToUpper()))
                            {
                                // Add it to the results
                                AppSettings.FoundPaths().Add(file);
                            }
                        }
                        else
                        {
                            // Add it to the results
                            AppSettings.FoundPaths().Add(file);
                        }
                    }

                }
                catch (System.Exception)
                {
                }
            }

            if (MessageLog.IncludeSubfolders() == true)
            {
                if (MessageLog.SearchDirectories())
                {
                    AppSettings.FoundPaths().Add(MessageLog.SearchFolder());

                    try
                    {
                        foreach (string directory in System.IO.Directory.GetDirectories(MessageLog.SearchFolder(), pattern, System.IO.SearchOption.AllDirectories))
                        {
                            System.Threading.Thread.Sleep(200);

                            if (FileWorker.CancellationPending)
                            {
                                e.Cancel = true;
                                return;
                            }

                            if (MessageLog.NamePart().Length > 0)
                            {
                                name = System.IO.Path.GetFileNameWithoutExtension(directory);

                                // Get the attributes of the directory
                                System.IO.FileAttributes attributes = System.IO.File.GetAttributes(directory);

                                // Only search for directories
                                if ((attributes & System.IO.FileAttributes.Directory) == System.IO.FileAttributes.Directory)
                                {
                                    if (name.ToUpper().Contains(MessageLog.NamePart().ToUpper()))
                                    {
                                        // Add it to the results
                                        AppSettings.FoundPaths().Add(directory);
                                    }
                                }
                            }
                            else
                            {
                                // Get the attributes of the directory
                                System.IO.FileAttributes directoryAttributes = System.IO.File.GetAttributes(directory);

                                // Only search for directories
                                if ((directoryAttributes & System.IO.FileAttributes.Directory) == System.IO.FileAttributes.Directory)
                                {
                                    // Add it to the results
                                    AppSettings.FoundPaths().Add(directory);
                                }
                            }
                        }
                    }
                    catch (System.Exception)
                    {
                    }
                }


                if (!MessageLog.SearchDirectories())
                {
                    // Search for any files
                    try
                    {
                        foreach (string nestedFile in System.IO.Directory.GetFiles(MessageLog.SearchFolder(), pattern, System.IO.SearchOption.AllDirectories))
                        {
                            System.Threading.Thread.Sleep(200);

                            if (FileWorker.CancellationPending)
                            {
                                e.Cancel = true;
                                return;
                            }

                            if (MessageLog.NamePart().Length > 0)
                            {
                                name = System.IO.Path.GetFileNameWithoutExtension(nestedFile);
                                if (name.ToUpper().Contains(MessageLog.NamePart().ToUpper()))
                                {
                                    // Add it to the results
                                    AppSettings.FoundPaths().Add(nestedFile);
                                }
                            }
                            else
                            {
                                // Add it to the results
                                AppSettings.FoundPaths().Add(nestedFile);
                            }
                        }

                    }
                    catch (System.Exception)
                    {
                    }
                }
            }
        }

        MessageLog.SearchDirectories(false);
        MessageLog.IncludeSubfolders(false);

        // STOP - Stop background search if the worker is asked to cancel

    }

    private void OnSearchWorkCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
    {
        IncludeSubfoldersCheck.IsChecked = false;
        ScanProgressBar.IsIndeterminate = false;
        ScanProgressBar.Visibility = System.Windows.Visibility.Hidden;
        MessageLog.TypedExtension(string.Empty);
        MessageLog.SearchDirectories(false);

        ScanPauseButton.Visibility = System.Windows.Visibility.Collapsed;
        CancelButton.Visibility = System.Windows.Visibility.Visible;
        FileWorker.CancelAsync();

        if (SearchCancelled)
        {
            ScanProgressBar.Visibility = System.Windows.Visibility.Collapsed;
            SearchCancelled = false;
        }
        else
        {
            System.Data.DataTable fullTable = new System.Data.DataTable();
            System.Data.DataTable shortTable = new System.Data.DataTable();

            fullTable = CreateFullFileTable();
            shortTable = CreateShortFileTable();

            ImportFiles(fullTable, shortTable);
        }
    }


    /// <summary>
    /// Method that displays a message pertinent to the users search status
    /// </summary>
    /// <param name="fileCount">File items count</param>
    /// <param name="directoryCount">Directory items count</param>
    private void ShowCountSummary(int fileCount, int directoryCount)
    {
        // START - Reset labels and buttons
        NextButton.Visibility = System.Windows.Visibility.Visible;
        ScanPauseButton.Visibility = System.Windows.Visibility.Collapsed;
        CancelButton.Visibility = System.Windows.Visibility.Visible;
        PreviousButton.Visibility = System.Windows.Visibility.Collapsed;
        ScanLabelOne.Visibility = System.Windows.Visibility.Visible;
        DetailLabelOne.Visibility = System.Windows.Visibility.Collapsed;
        DetailLabelTwo.Visibility = System.Windows.Visibility.Collapsed;
        ScanLabelOne.Content = string.Empty;
        DetailLabelOne.Content = string.Empty;
        DetailLabelTwo.Content = string.Empty;
        ScanLabelOne.Foreground = System.Windows.Media.Brushes.Black;
        DetailLabelOne.Foreground = System.Windows.Media.Brushes.Black;
        DetailLabelTwo.Foreground = System.Windows.Media.Brushes.Black;
        // STOP - Reset labels and buttons

        // No items found
        if (fileCount == 0 && directoryCount == 0)
        {
            ScanLabelOne.Content = StringTable.mn(1410804719);
            DetailLabelOne.Content = string.Empty;
            DetailLabelTwo.Content = StringTable.mn(1410804668);
        }

        // Only one file found
        if (fileCount == 1 && directoryCount == 0)
        {
            ScanLabelOne.Content = StringTable.mn(1410806848);
            DetailLabelOne.Content = StringTable.mn(1410806892);
            DetailLabelTwo.Content = StringTable.mn(1410806788);
        }

        // Only one file and directory found
        if (fileCount == 1 && directoryCount == 1)
        {
            ScanLabelOne.Content = StringTable.mn(1410806848);
            DetailLabelOne.Content = StringTable.mn(1410806988);
            DetailLabelTwo.Content = StringTable.mn(1410804668);
        }

        // Multiple files, no directories found
        if (fileCount > 1 && directoryCount == 0)
        {
            ScanLabelOne.Content = fileCount + StringTable.mn(1410806940);
            DetailLabelOne.Content = StringTable.mn(1410806920);
            DetailLabelTwo.Content = StringTable.mn(1410807130);
        }

        // Multiple files and directories found
        if (fileCount > 1 && directoryCount > 0)
        {
            ScanLabelOne.Content = fileCount + StringTable.mn(1410806940);

            // One more file than directory found
            if (fileCount - directoryCount == 1)
            {
                DetailLabelOne.Content = StringTable.mn(1410807137);
                DetailLabelTwo.Content = StringTable.mn(1410807103);
            }

            if (fileCount - directoryCount > 1)
            {
                if (directoryCount == 1)
                {
                    DetailLabelOne.Content = directoryCount + StringTable.mn(1410807233);
                }

                if (directoryCount > 1)
                {
                    DetailLabelOne.Content = directoryCount + StringTable.mn(1410807264);
                }

                DetailLabelTwo.Content = StringTable.mn(1410807229);

            }
        }

        if (fileCount > 0 && fileCount == directoryCount)
        {
            ScanLabelOne.Content = fileCount + StringTable.mn(1410806940);
            DetailLabelOne.Content = StringTable.mn(1410807422);
            DetailLabelTwo.Content = StringTable.mn(1410804668);
        }


        if (fileCount > directoryCount)
        {
            NextButton.Visibility = System.Windows.Visibility.Collapsed;
            ScanPauseButton.Visibility = System.Windows.Visibility.Collapsed;
            CancelButton.Visibility = System.Windows.Visibility.Visible;
            PreviousButton.Visibility = System.Windows.Visibility.Visible;
        }


        DetailLabelOne.Visibility = System.Windows.Visibility.Visible;
        DetailLabelTwo.Visibility = System.Windows.Visibility.Visible;
    }
}
