namespace Concord {
    using System.Data;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Media;

    /// <summary>
    /// The window's state, its start, and the handlers and helpers that Connect and the other
    /// pieces call.
    /// </summary>
    public sealed partial class Window1 : Window {

        // Catalogue of entries and the options row.
        private DataTable CatalogueTable = new DataTable();
        private DataTable OptionsTable = new DataTable();
        // Pending items of a drop (DroppedItemsView) or of a folder search (FoundItemsView).
        private DataView DroppedItemsView = new DataView();
        private DataView FoundItemsView = new DataView();
        private System.ComponentModel.BackgroundWorker FileWorker = new System.ComponentModel.BackgroundWorker();
        // Set when the user cancels the folder search.
        private bool SearchCancelled;
        // The licence flag: without a licence the list keeps its first five rows.
        private new bool IsLoaded;
        private LicenceManager SearchState;
        private LicenceResult SortState;
        private ServiceResult FilterState;
        private System.Windows.Media.Animation.Storyboard FadeStoryboard = new System.Windows.Media.Animation.Storyboard();
        private System.Collections.Generic.List<string> ListEightItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListTwoItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListFourItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListThreeItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListFiveItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListElevenItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListNineItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListTwelveItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListTenItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListOneItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListSevenItems = new System.Collections.Generic.List<string>();
        private System.Collections.Generic.List<string> ListSixItems = new System.Collections.Generic.List<string>();

        public Window1() {
            InitializeComponent();
            FileWorker.WorkerSupportsCancellation = true;
            FileWorker.DoWork += DoSearchWork;
            FileWorker.RunWorkerCompleted += OnSearchWorkCompleted;
        }

        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        private static extern bool GetVersionEx(ref OSVERSIONINFO osVersionInfo);

        /// <summary>
        /// Loaded: the options (written with defaults when missing or malformed) are read and
        /// shown, then the catalogue is searched and the list view opens.
        /// </summary>
        private void OnConnectClick(object sender, RoutedEventArgs e) {
            LoadSettings();
            if (OptionsTable.Rows.Count == 0) {
                OptionsTable = DataTableHelpers.LoadOptions() ?? OptionsTable;
            }
            if (OptionsTable.Rows.Count > 0) {
                FourthTabCheckBoxOne.IsChecked = IsOptionOn(1410805553);
                FourthTabCheckBoxTwo.IsChecked = IsOptionOn(1410805538);
                CompactViewRadio.IsChecked = IsOptionOn(1410805716);
                FourthTabRadioTwo.IsChecked = IsOptionOn(1410805700);
                FourthTabRadioThree.IsChecked = IsOptionOn(1410805744);
                RecurseCheckBox.IsChecked = IsOptionOn(1410805662);
                FourthTabRadioFour.IsChecked = IsOptionOn(1410803845);
                FourthTabRadioFive.IsChecked = IsOptionOn(1410805695);
                FourthTabRadioSix.IsChecked = IsOptionOn(1410803895);
                FourthTabCheckBoxThree.IsChecked = IsOptionOn(1410803807);
                IncludeSubfoldersCheckBox.IsChecked = FourthTabCheckBoxThree.IsChecked;
                FourthTabCheckBoxFour.IsChecked = IsOptionOn(1410803793);
                FilterComboBox.Text = OptionsTable.Rows[0][StringTable.mn(1410805504)].ToString();
                FirstSlider.Value = System.Convert.ToDouble(OptionsTable.Rows[0][StringTable.mn(1410803776)], System.Globalization.CultureInfo.InvariantCulture);
                SecondSlider.Value = System.Convert.ToDouble(OptionsTable.Rows[0][StringTable.mn(1410803822)], System.Globalization.CultureInfo.InvariantCulture);
                ThirdSlider.Value = System.Convert.ToDouble(OptionsTable.Rows[0][StringTable.mn(1410803741)], System.Globalization.CultureInfo.InvariantCulture);
            }
            System.Windows.Media.Animation.DoubleAnimation fade = new System.Windows.Media.Animation.DoubleAnimation(0, 1, new Duration(System.TimeSpan.FromMilliseconds(400)));
            System.Windows.Media.Animation.Storyboard.SetTarget(fade, FourthTabPopupBorder);
            System.Windows.Media.Animation.Storyboard.SetTargetProperty(fade, new PropertyPath(UIElement.OpacityProperty));
            FadeStoryboard.Children.Add(fade);
            ResetInputState();
            ShowResultsMode();
        }

        // Options are stored as 0 for checked and 1 for unchecked.
        private bool IsOptionOn(int column) {
            return OptionsTable.Rows[0][StringTable.mn(column)].ToString() == "0";
        }

        private void RecreateDefaultSettings() {
            OptionsTable = new DataTable();
            CreateDefaultSettings();
        }

        private bool IsXmlWellFormed(string path) {
            try {
                new System.Xml.XmlDocument().Load(path);
                return true;
            } catch (System.Exception) {
                return false;
            }
        }

        /// <summary>
        /// Shows the catalogue entries of a category, or those whose name or category holds the
        /// text; an empty text shows them all. The list view gets every match; the manage tab
        /// splits them by mode into its two lists.
        /// </summary>
        private void ApplyFilter(string text) {
            DataView view = new DataView(CatalogueTable);
            if (!string.IsNullOrEmpty(text) && CatalogueTable.Columns.Contains(StringTable.mn(1410803942))) {
                string literal = text.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("*", "[*]");
                view.RowFilter = "[" + StringTable.mn(1410803942) + "] = '" + text.Replace("'", "''") + "' OR [" + StringTable.mn(1410803909) + "] LIKE '%" + literal + "%'";
            }
            if (CatalogueTable.Columns.Contains(StringTable.mn(1410803909))) {
                view.Sort = "[" + StringTable.mn(1410803909) + "]";
            }
            ResultsList.ItemsSource = view;
            if (MainTabControl.Visibility == Visibility.Visible && CatalogueTable.Columns.Contains(StringTable.mn(1410803859))) {
                string filter = view.RowFilter.Length > 0 ? "(" + view.RowFilter + ") AND " : string.Empty;
                DriveList.ItemsSource = new DataView(CatalogueTable, filter + "Convert([" + StringTable.mn(1410803859) + "], 'System.Int32') = 0", view.Sort, DataViewRowState.CurrentRows);
                FileListTwo.ItemsSource = new DataView(CatalogueTable, filter + "Convert([" + StringTable.mn(1410803859) + "], 'System.Int32') <> 0", view.Sort, DataViewRowState.CurrentRows);
            }
        }

        private void ApplyFilterName() {
            ApplyFilter(SearchBox.Text);
        }

        /// <summary>
        /// Display name of the catalogue row whose path is the key; the sibling of
        /// LookupEntryCategory, which reads the category.
        /// </summary>
        private static string LookupEntryName(string key, DataTable table) {
            string value = string.Empty;
            DataView view = new DataView(table);
            if (key.Contains(StringTable.mn(1410805605))) {
                key = key.Replace(StringTable.mn(1410805605), StringTable.mn(1410807553));
            }
            view.RowFilter = StringTable.mn(1410807608) + key + StringTable.mn(1410805605);
            foreach (DataRowView row in view) {
                value = row[StringTable.mn(1410803909)].ToString();
            }
            return value;
        }

        private System.Collections.Generic.IEnumerable<Button> CategoryButtons() {
            return new[] { ActionButtonOne, ActionButtonTwo, ActionButtonThree, ActionButtonFour, ActionButtonFive, ActionButtonSix, ActionButtonSeven, ActionButtonEight, ActionButtonNine, ActionButtonTen, ActionButtonEleven, ActionButtonTwelve, ActionButtonThirteen, ActionButtonFourteen, ActionButtonFifteen, ActionButtonSixteen, ActionButtonSeventeen, ActionButtonEighteen, MainTabButtonOne, MainTabButtonTwo, MainTabButtonThree };
        }

        private void ResetCategoryColors() {
            Brush brush = (Brush)new BrushConverter().ConvertFrom(StringTable.mn(1410805829));
            foreach (Button button in CategoryButtons()) {
                button.Background = brush;
            }
        }

        private void HighlightCategory(string name) {
            Brush brush = (Brush)new BrushConverter().ConvertFrom(StringTable.mn(1410805843));
            foreach (Button button in CategoryButtons()) {
                if (button.Content != null && button.Content.ToString() == name) {
                    button.Background = brush;
                }
            }
        }

        // A group icon puts its three categories on the manage tab's buttons.
        private void SelectGroup(int firstName) {
            SetButtonLabelsByGroup(StringTable.mn(firstName));
            HighlightCategory(AppSettings.CurrentCategory());
        }

        private void SelectFirstGroup() { SelectGroup(1410802779); }
        private void SelectSecondGroup() { SelectGroup(1410802785); }
        private void SelectThirdGroup() { SelectGroup(1410802706); }
        private void SelectFourthGroup() { SelectGroup(1410802735); }
        private void SelectFifthGroup() { SelectGroup(1410802942); }
        private void SelectSixthGroup() { SelectGroup(1410802833); }

        /// <summary>
        /// The list entry under the point, or null when the point is on no entry.
        /// </summary>
        private object HitTestListItem(ListBox listBox, Point point) {
            DependencyObject element = listBox.InputHitTest(point) as DependencyObject;
            while (element != null && element != listBox) {
                if (element is ListBoxItem) {
                    return listBox.ItemContainerGenerator.ItemFromContainer(element);
                }
                element = element is Visual ? VisualTreeHelper.GetParent(element) : LogicalTreeHelper.GetParent(element);
            }
            return null;
        }

        // The same, and the entry becomes the selection.
        private object SelectListItemAt(ListBox listBox, Point point) {
            object item = HitTestListItem(listBox, point);
            if (item != null) {
                listBox.SelectedItem = item;
            }
            return item;
        }

        private void FadeOut() {
            RootCanvas.BeginAnimation(UIElement.OpacityProperty, new System.Windows.Media.Animation.DoubleAnimation(0.4, new Duration(System.TimeSpan.FromMilliseconds(300))));
        }

        private void FadeIn() {
            RootCanvas.BeginAnimation(UIElement.OpacityProperty, new System.Windows.Media.Animation.DoubleAnimation(1, new Duration(System.TimeSpan.FromMilliseconds(300))));
        }

        /// <summary>
        /// Counts of a drop: all items, those already in the catalogue and the new ones.
        /// </summary>
        private void UpdateStatusLabels(int totalCount, int knownCount, int newCount) {
            ScanLabelOne.Visibility = Visibility.Visible;
            DetailLabelOne.Visibility = Visibility.Visible;
            DetailLabelTwo.Visibility = Visibility.Visible;
            ScanLabelOne.Content = totalCount + StringTable.mn(1410806940);
            DetailLabelOne.Content = knownCount.ToString();
            DetailLabelTwo.Content = newCount.ToString();
        }

        // An option stored as 0 is on.
        private string GetStatusText(int value) {
            return value == 0 ? StringTable.Get(1410809027) : "-";
        }

        private DataTable CreateFullFileTable() {
            DataTable table = new DataTable();
            foreach (int column in new[] { 1410807463, 1410807644, 1410802987, 1410807630, 1410805901, 1410805504 }) {
                table.Columns.Add(StringTable.mn(column), typeof(string));
            }
            return table;
        }

        private DataTable CreateShortFileTable() {
            return CreateFullFileTable();
        }

        /// <summary>
        /// Sorts the paths found by the folder search into those already in the catalogue (the
        /// results list) and new ones (the pending list, named and saved one at a time), in the
        /// columns of a drop.
        /// </summary>
        private void ImportFiles(DataTable knownFiles, DataTable newFiles) {
            int directoryCount = 0;
            foreach (string path in AppSettings.FoundPaths()) {
                bool isDirectory = System.IO.Directory.Exists(path);
                string version = isDirectory ? StringTable.mn(1410805169) : FileHelpers.GetFileVersion(path);
                if (isDirectory) {
                    directoryCount = directoryCount + 1;
                }
                if (DataTableHelpers.RowExists(path, CatalogueTable)) {
                    knownFiles.Rows.Add(path, LookupEntryName(path, CatalogueTable), version, path, FileHelpers.GetFileName(path), Concord.Window1.LookupEntryCategory(path, CatalogueTable));
                } else {
                    newFiles.Rows.Add(path, System.IO.Path.GetFileNameWithoutExtension(path), version, path, FileHelpers.GetFileName(path), string.Empty);
                }
            }
            BindResultsGrid(knownFiles);
            FoundItemsView = new DataView(newFiles);
            FoundItemsView.Sort = StringTable.mn(1410807644);
            ExpanderListOne.ItemsSource = FoundItemsView;
            ShowCountSummary(AppSettings.FoundPaths().Count - directoryCount, directoryCount);
        }

        private void OnTitleBarMouseDown(object sender, MouseButtonEventArgs e) {
            if (e.LeftButton == MouseButtonState.Pressed) {
                DragMove();
            }
        }

        private void PreviewListItemMove(object sender, MouseEventArgs e) {
            ((ListBox)sender).Focus();
        }

        // The details popup of an entry that could not be opened: open its folder, or close.
        private void OnLaunchProcessClick(object sender, RoutedEventArgs e) {
            string directory = SessionState.GetDirectory();
            LaunchProcess(directory, directory, FileHelpers.GetFileName(directory));
            OnClosePopupClick(sender, e);
        }

        private void OnClosePopupClick(object sender, RoutedEventArgs e) {
            ToolTipPopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
        }

        private void OnButtonMouseEnter(object sender, MouseEventArgs e) {
            ((Control)sender).Background = Brushes.LightSteelBlue;
        }

        private void OnButtonMouseLeave(object sender, MouseEventArgs e) {
            ((Control)sender).ClearValue(Control.BackgroundProperty);
        }

        private void OnPanelEMouseEnter(object sender, MouseEventArgs e) { OnBorderMouseEnter(sender, e); }
        private void OnPanelEMouseLeave(object sender, MouseEventArgs e) { OnBorderMouseLeave(sender, e); }
        private void OnPanelGMouseEnter(object sender, MouseEventArgs e) { OnBorderMouseEnter(sender, e); }
        private void OnPanelGMouseLeave(object sender, MouseEventArgs e) { OnBorderMouseLeave(sender, e); }
        private void OnPanelHMouseEnter(object sender, MouseEventArgs e) { OnBorderMouseEnter(sender, e); }
        private void OnPanelHMouseLeave(object sender, MouseEventArgs e) { OnBorderMouseLeave(sender, e); }

        private void OnBorderMouseEnter(object sender, MouseEventArgs e) {
            ((System.Windows.Controls.Border)sender).Background = Brushes.LightSteelBlue;
        }

        private void OnBorderMouseLeave(object sender, MouseEventArgs e) {
            ((System.Windows.Controls.Border)sender).ClearValue(System.Windows.Controls.Border.BackgroundProperty);
        }

        private void OnRefreshListClick(object sender, MouseButtonEventArgs e) {
            RunSearch(AppSettings.CurrentCategory());
        }

        /// <summary>
        /// Picks the entry under the mouse in a manage list and drags it: onto a category button
        /// (moved), onto the bin (deleted) or back onto a list (renamed). The header drags the
        /// window.
        /// </summary>
        private void StartItemDrag(object sender, MouseButtonEventArgs e) {
            ListBox listBox = sender as ListBox;
            if (listBox == null) {
                OnTitleBarMouseDown(sender, e);
                return;
            }
            DataRowView item = SelectListItemAt(listBox, e.GetPosition(listBox)) as DataRowView;
            if (item == null) {
                return;
            }
            string path = item[StringTable.mn(1410805203)].ToString();
            SessionState.StoreSelection(path.Replace(StringTable.mn(1410805605), StringTable.mn(1410807553)), item[StringTable.mn(1410803909)].ToString(), item[StringTable.mn(1410803942)].ToString());
            RenameOldNameTextBox.Text = item[StringTable.mn(1410805184)].ToString();
            DragDrop.DoDragDrop(listBox, item, DragDropEffects.Move);
        }

        private void OnDragOverFirstGroup(object sender, DragEventArgs e) { ResetCategoryColors(); SelectFirstGroup(); }
        private void OnDragOverSecondGroup(object sender, DragEventArgs e) { ResetCategoryColors(); SelectSecondGroup(); }
        private void OnDragOverThirdGroup(object sender, DragEventArgs e) { ResetCategoryColors(); SelectThirdGroup(); }
        private void OnDragOverFourthGroup(object sender, DragEventArgs e) { ResetCategoryColors(); SelectFourthGroup(); }
        private void OnDragOverFifthGroup(object sender, DragEventArgs e) { ResetCategoryColors(); SelectFifthGroup(); }
        private void OnDragOverSixthGroup(object sender, DragEventArgs e) { ResetCategoryColors(); SelectSixthGroup(); }

        private void OnCategoryClick(object sender, MouseEventArgs e) {
            ResetCategoryColors();
            HighlightCategory(((Button)sender).Content.ToString());
        }

        private void OnTabSelectionChanged(object sender, SelectionChangedEventArgs e) {
            if (e.OriginalSource == MainTabControl && MainTabControl.SelectedIndex == 0) {
                ApplyFilter(AppSettings.CurrentCategory());
            }
        }

        // Rename popup: a new name of 1 to 25 characters can be saved.
        private void OnTitleTextChanged(object sender, TextChangedEventArgs e) {
            RenameLabel.Visibility = Visibility.Collapsed;
            RenameOkButton.Visibility = RenameNewNameTextBox.Text.Length > 0 && RenameNewNameTextBox.Text.Length <= 25 ? Visibility.Visible : Visibility.Hidden;
            RenameOkButton.Foreground = Brushes.Black;
        }

        private void OnDescriptionTextChanged(object sender, TextChangedEventArgs e) {
            OnTitleTextChanged(sender, e);
        }

        private void OnRestartClick(object sender, RoutedEventArgs e) {
            RenamePopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
        }

        // An entry dropped back onto a manage list opens the rename popup for it.
        private void HandleListDrop(object sender, DragEventArgs e) {
            RenameNewNameTextBox.Text = SessionState.GetSelectedName();
            RenameLabel.Visibility = Visibility.Collapsed;
            RenameOkButton.Visibility = Visibility.Visible;
            RenamePopup.IsOpen = true;
            DimmerBorder.Opacity = 0.5;
        }

        /// <summary>
        /// The folder search's location: the folder entry also searches folders, the typed
        /// entry asks for an extension.
        /// </summary>
        private void OnCategorySelectionChanged(object sender, System.EventArgs e) {
            ComboBoxItem selectedItem = LocationCombo.SelectedItem as ComboBoxItem;
            StackPanel panel = selectedItem == null ? null : selectedItem.Content as StackPanel;
            TextBlock label = panel == null ? null : panel.Children[1] as TextBlock;
            if (label == null) {
                return;
            }
            MessageLog.SearchDirectories(label.Text == StringTable.mn(1410804677));
            if (label.Text == StringTable.mn(1410808154)) {
                ScanPopup.IsOpen = true;
                DimmerBorder.Opacity = 0.5;
                ScanPopupTextBox.Focus();
            }
        }

        /// <summary>
        /// Sets the drop kind when a drag enters the drop list: text and links, or files.
        /// </summary>
        private void OnFileDragEnter(object sender, DragEventArgs e) {
            bool files = e.Data.GetDataPresent(DataFormats.FileDrop);
            AppSettings.IsFileDrop(files);
            AppSettings.ReadDroppedFiles(files);
            AppSettings.IsTextDrop(!files && e.Data.GetDataPresent(typeof(string)));
            e.Effects = DragDropEffects.Copy;
        }

        private void OnCodeTextChanged(object sender, TextChangedEventArgs e) {
            MessageLog.TypedExtension(ScanPopupTextBox.Text.Trim());
        }

        // Start searches with the typed extension; stop drops it.
        private void OnSubmitClick(object sender, RoutedEventArgs e) {
            ScanPopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
            ValidateSearchInput(sender, e);
        }

        private void OnCancelClick(object sender, RoutedEventArgs e) {
            ScanPopupTextBox.Text = string.Empty;
            MessageLog.TypedExtension(string.Empty);
            LocationCombo.SelectedIndex = 0;
            ScanPopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
        }

        // Add form: the name may have 25 characters; the labels show what is left.
        private void OnNameTextChanged(object sender, TextChangedEventArgs e) {
            ExpanderLabelOne.Content = (25 - ExpanderTextBoxTwo.Text.Length).ToString();
            if (ExpanderTextBoxTwo.Text.Length > 25) {
                MarkInvalid(ExpanderTextBoxTwo);
            } else {
                MarkValid(ExpanderTextBoxTwo);
            }
        }

        private void OnLabelTextChanged(object sender, TextChangedEventArgs e) {
            ExpanderLabelTwo.Content = ExpanderTextBoxThree.Text.Length.ToString();
        }

        private void OnScrollBottomClick(object sender, RoutedEventArgs e) {
            ExpanderScrollViewer.ScrollToBottom();
        }

        // Closing the category expander without a choice marks its header.
        private void OnValidateRadioClick(object sender, RoutedEventArgs e) {
            if (ExpanderTextOne.FontWeight != FontWeights.Bold) {
                ExpanderTextOne.Foreground = Brushes.Red;
            }
        }

        private void OnFocusBottomClick(object sender, RoutedEventArgs e) {
            ExpanderScrollViewer.ScrollToBottom();
            ExpanderTextBoxFour.Focus();
        }

        private void OnCollapseExpanderClick(object sender, RoutedEventArgs e) {
            ExpanderTextThree.FontWeight = ExpanderTextBoxFour.Text.Length > 0 ? FontWeights.Bold : FontWeights.Normal;
        }

        // The summary of a saved entry closes; with no pending item left the form starts anew.
        private void OnResetViewClick(object sender, RoutedEventArgs e) {
            ExpanderPopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
            if (ExpanderListOne.Items.Count == 0) {
                OnNewClicked(sender, e);
            }
        }

        // System information: an expander brings its section into view; closing it empties the
        // list; a click on the list reads it again.
        private void ShowSection(object sender) {
            ((FrameworkElement)sender).BringIntoView();
        }

        private void HideSection(ListBox list, System.Windows.Controls.Border border, Button button) {
            list.ItemsSource = null;
            border.Visibility = Visibility.Collapsed;
            button.Visibility = Visibility.Visible;
        }

        private void OnShowVvClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideVvClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListOne, ThirdTabBorderOne, ThirdTabButtonOne); }
        private void OnShowListAClick(object sender, MouseButtonEventArgs e) { PopulateList01(sender, e); }
        private void OnShowVzClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideVzClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListTwo, ThirdTabBorderTwo, ThirdTabButtonTwo); }
        private void OnShowListBClick(object sender, MouseButtonEventArgs e) { PopulateList02(sender, e); }
        private void OnShowWdClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideWdClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListThree, ThirdTabBorderThree, ThirdTabButtonThree); }
        private void OnShowListCClick(object sender, MouseButtonEventArgs e) { PopulateList03(sender, e); }
        private void OnShowWhClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideWhClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListFour, ThirdTabBorderFour, ThirdTabButtonFour); }
        private void OnShowListDClick(object sender, MouseButtonEventArgs e) { PopulateList04(sender, e); }
        private void OnShowWlClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideWlClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListFive, ThirdTabBorderFive, ThirdTabButtonFive); }
        private void OnShowListEClick(object sender, MouseButtonEventArgs e) { PopulateList05(sender, e); }
        private void OnShowWpClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideWpClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListSix, ThirdTabBorderSix, ThirdTabButtonSix); }
        private void OnShowListFClick(object sender, MouseButtonEventArgs e) { PopulateList06(sender, e); }
        private void OnShowWtClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideWtClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListSeven, ThirdTabBorderSeven, ThirdTabButtonSeven); }
        private void OnShowListGClick(object sender, MouseButtonEventArgs e) { PopulateList07(sender, e); }
        private void OnShowWxClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideWxClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListEight, ThirdTabBorderEight, ThirdTabButtonEight); }
        private void OnShowListHClick(object sender, MouseButtonEventArgs e) { PopulatePrefixedList(sender, e); }
        private void OnShowXbClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideXbClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListNine, ThirdTabBorderNine, ThirdTabButtonNine); }
        private void OnShowListIClick(object sender, MouseButtonEventArgs e) { PopulateList09(sender, e); }
        private void OnShowXfClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideXfClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListTen, ThirdTabBorderTen, ThirdTabButtonTen); }
        private void OnShowListJClick(object sender, MouseButtonEventArgs e) { PopulateList10(sender, e); }
        private void OnShowXjClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideXjClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListEleven, ThirdTabBorderEleven, ThirdTabButtonEleven); }
        private void OnShowListKClick(object sender, MouseButtonEventArgs e) { PopulateList11(sender, e); }
        private void OnShowXnClick(object sender, RoutedEventArgs e) { ShowSection(sender); }
        private void OnHideXnClick(object sender, RoutedEventArgs e) { HideSection(ThirdTabListTwelve, ThirdTabBorderTwelve, ThirdTabButtonTwelve); }
        private void OnShowListLClick(object sender, MouseButtonEventArgs e) { PopulateList12(sender, e); }

        /// <summary>
        /// The three sliders set the opacity of the window, of the list and of the main area,
        /// kept in the options row.
        /// </summary>
        private void StoreSlider(int column, Label label, double value) {
            if (label != null) {
                label.Content = value.ToString("0.00");
            }
            if (OptionsTable.Rows.Count > 0 && OptionsTable.Columns.Contains(StringTable.mn(column))) {
                OptionsTable.Rows[0][StringTable.mn(column)] = (float)value;
            }
        }

        private void OnFirstSliderChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {
            StoreSlider(1410803776, FirstSliderLabel, e.NewValue);
            Opacity = System.Math.Max(0.2, e.NewValue);
        }

        private void OnSecondSliderChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {
            StoreSlider(1410803822, SecondSliderLabel, e.NewValue);
            if (ResultsList != null) {
                ResultsList.Opacity = e.NewValue;
            }
        }

        private void OnThirdSliderChanged(object sender, RoutedPropertyChangedEventArgs<double> e) {
            StoreSlider(1410803741, ThirdSliderLabel, e.NewValue);
            if (MainTabControl != null) {
                MainTabControl.Opacity = e.NewValue;
            }
        }

        // The options' location choice is also the folder search's location.
        private void OnFilterSelectionChanged(object sender, System.EventArgs e) {
            LocationCombo.SelectedIndex = SortComboBox.SelectedIndex;
        }

        // Closes the options summary.
        private void OnStopAnimationClick(object sender, RoutedEventArgs e) {
            FadeStoryboard.Stop(this);
            FourthTabPopup.IsOpen = false;
            FadeIn();
            EighthButtonOne.Visibility = Visibility.Visible;
            EighthButtonTwo.Visibility = Visibility.Visible;
        }

        private void OnScrollToEndClick(object sender, RoutedEventArgs e) {
            FourthTabScrollViewer.ScrollToEnd();
        }

        private void OnScrollToEndRepeatClick(object sender, RoutedEventArgs e) {
            FourthTabScrollViewer.ScrollToEnd();
        }

        /// <summary>
        /// Shows the chosen category and reports how many entries it holds.
        /// </summary>
        private void OnApplyFilterClick(object sender, RoutedEventArgs e) {
            string category = FourthTabComboBox.Text;
            int count = 0;
            foreach (DataRow row in CatalogueTable.Rows) {
                if (CatalogueTable.Columns.Contains(StringTable.mn(1410803942)) && row[StringTable.mn(1410803942)].ToString() == category) {
                    count = count + 1;
                }
            }
            AppSettings.CurrentCategory(category);
            ApplyFilter(category);
            FifthPopupTextOne.Text = category;
            FifthPopupTextTwo.Text = count.ToString();
            FifthPopup.IsOpen = true;
            DimmerBorder.Opacity = 0.5;
            FadeOut();
        }

        private void OnClosePanelClick(object sender, RoutedEventArgs e) {
            FifthPopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
            FadeIn();
        }

        // Expanding the list of removed entries needs no action.
        private void OnNoOpClick(object sender, RoutedEventArgs e) {
        }

        private void OnHyperlinkNavigate(object sender, System.Windows.Navigation.RequestNavigateEventArgs e) {
            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo(e.Uri.AbsoluteUri) { UseShellExecute = true });
            e.Handled = true;
        }
    }
}
