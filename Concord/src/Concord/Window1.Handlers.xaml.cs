/*
 * Event handlers for the main window. Selecting a row in the expander list fills the detail boxes
 * from ItemCache and may launch the entry. Category buttons work in two modes set by
 * FourthTabCheckBoxOne: they either relabel and recolor the three main tab buttons and filter, or
 * they paint the clicked button and store the category through AppSettings.CurrentCategory.
 * Overlays are opened by disabling the six icon images, hiding the two eighth buttons, dimming
 * DimmerBorder and calling FadeOut, and the matching close handlers undo those steps. Other
 * handlers fill system-information lists, check a licence file chosen in a file dialog, and remove
 * catalogue rows whose files are gone, then write the table back to XML and report what was
 * removed.
 */
namespace Concord {
    
    
    /// <summary>
    /// Window1
    /// </summary>
    public sealed partial class Window1 : global::System.Windows.Window, global::System.Windows.Markup.IComponentConnector, global::System.Windows.Markup.IStyleConnector {
        
        /// <summary>
        /// Clears the four boxes and the cached name, version and path before reading the
        /// selection. If no row is selected, the later steps therefore read empty strings from
        /// ItemCache. The cached target and link name are not cleared here, so they keep their
        /// previous values until a row overwrites them.
        /// </summary>
        private void ResetFieldsFromSelection(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            ExpanderTextBoxTwo.Text = string.Empty;
            ExpanderTextBoxThree.Text = string.Empty;
            ExpanderTextBoxOne.Text = string.Empty;
            ExpanderTextBoxFour.Text = string.Empty;
            ItemCache.EntryName(string.Empty);
            ItemCache.EntryVersion(string.Empty);
            ItemCache.EntryPath(string.Empty);
            ExpanderTwo.IsExpanded = false;
            ExpanderThree.IsExpanded = false;
            ExpanderTextBoxOne.FontWeight = System.Windows.FontWeights.Normal;
            ExpanderTextBoxOne.Foreground = global::System.Windows.Media.Brushes.Black;
            ExpanderButtonTwo.IsEnabled = true;
            ExpanderButtonTwo.Foreground = global::System.Windows.Media.Brushes.Black;
            // The sender must be a Border whose DataContext is one of the list's rows. That row
            // becomes the list's selection, so clicking anywhere on the border selects its entry.
            ExpanderListOne.SelectedItem = (sender as System.Windows.Controls.Border).DataContext;
            if (!ExpanderListOne.IsFocused)
            {
                ExpanderListOne.Focus();
            }
            // Columns are read by position: 0 target, 1 name, 2 version, 3 path, 4 link name, so
            // each row needs at least five columns. With several rows selected, each is stored in
            // turn and the last one's values are the ones used below.
            foreach (System.Data.DataRowView row in ExpanderListOne.SelectedItems)
            {
                ItemCache.SelectedTarget(row[0].ToString());
                ItemCache.EntryName(row[1].ToString());
                ItemCache.EntryVersion(row[2].ToString());
                ItemCache.EntryPath(row[3].ToString());
                ItemCache.SelectLinkName(row[4].ToString());
            }
            // The title shown in box two depends on three mode flags, and the blocks run in this
            // order. A later block overwrites an earlier one. When ShortcutDropped is true and both
            // ProgramDropped and TextDropped are false, the text set here is replaced by the bare
            // file name below.
            if (PageRanges.ProgramDropped() || PageRanges.ShortcutDropped())
            {
                ExpanderTextBoxTwo.Text = ItemCache.EntryName();
            }
            // This check does not depend on the block above. When TextDropped is true, it
            // overwrites whatever title that block set.
            if (PageRanges.TextDropped())
            {
                string title = ItemCache.EntryPath();
                // Drops exactly the first 11 characters by count when the path starts with this
                // marker. For example, a 15-character path that starts with it keeps only its last
                // 4 characters.
                if (title.StartsWith(StringTable.mn(1410808418)))
                {
                    title = title.Substring(11, title.Length - 11);
                }
                // This runs after the 11-character trim. A title that starts with this marker
                // loses its first 7 characters. For example, the 9 characters left above would
                // become 2.
                if (title.StartsWith(StringTable.mn(1410805183)))
                {
                    title = title.Substring(7, title.Length - 7);
                }
                ExpanderTextBoxTwo.Text = title;
            }
            else if (!PageRanges.ProgramDropped() && !PageRanges.TextDropped())
            {
                string path = ItemCache.EntryPath();
                string title = string.Empty;
                // Keeps only the file name without its folder or last extension, so a path such as
                // C:\Tools\app.exe gives app.
                title = System.IO.Path.GetFileNameWithoutExtension(path);
                ExpanderTextBoxTwo.Text = title;
            }
            ExpanderTextBoxThree.Text = ItemCache.EntryVersion();
            // Box one always gets the full cached path, whatever title box two received above.
            ExpanderTextBoxOne.Text = ItemCache.EntryPath();
            string description = string.Empty;
            // The description lookup is given the cached name, not the path.
            description = FileHelpers.GetFileDescription(ItemCache.EntryName());
            ExpanderTextBoxFour.Text = description;
            string filePath = string.Empty;
            string directory = string.Empty;
            // The directory and bare file name are taken from the same cached path and passed to
            // LaunchProcess along with the full path.
            string extension = System.IO.Path.GetExtension(ItemCache.EntryPath());
            FileHelpers.GetCategoryName(extension);
            filePath = ItemCache.EntryPath();
            directory = FileHelpers.GetDirectory(ItemCache.EntryPath());
            string fileName = string.Empty;
            fileName = FileHelpers.GetFileName(ItemCache.EntryPath());
            // Launches only when either of the two linked checkboxes is checked. The comparison is
            // with true, so an indeterminate (null) state counts as unchecked.
            // SetSecondCheckFromFirst and SetFirstCheckFromSecond normally keep the two boxes
            // equal.
            if (FourthTabCheckBoxThree.IsChecked == true || IncludeSubfoldersCheckBox.IsChecked == true)
            {
                this.LaunchProcess(directory, filePath, fileName);
            }
        }
        
        /// <summary>
        /// Closes ContextPopup and returns DimmerBorder to full opacity. Unlike the other close
        /// handlers, it does not re-enable the icon images, show the eighth buttons or call FadeIn.
        /// </summary>
        private void CloseOverlayAndRestoreOpacity(object sender, System.Windows.RoutedEventArgs e) {
            ContextPopup.IsOpen = false;
            DimmerBorder.Opacity = 1;
        }
        
        /// <summary>
        /// The same string is used as the file to open and as the working directory. With
        /// UseShellExecute set, the shell resolves it through its file associations instead of
        /// running it as a bare executable.
        /// </summary>
        private void LaunchShellTarget(object sender, System.Windows.RoutedEventArgs e) {
            System.Diagnostics.Process p = new System.Diagnostics.Process();
            p.StartInfo.FileName = StringTable.mn(1410808336);
            p.StartInfo.WorkingDirectory = StringTable.mn(1410808336);
            p.StartInfo.UseShellExecute = true;
            // Any exception from Start is caught and ignored, so a failed launch shows nothing to
            // the user.
            try
            {
                p.Start();
            }
            catch (System.Exception)
            {
            }
        }
        
        /// <summary>
        /// Does nothing unless FourthTabCheckBoxOne is checked. When it is checked, it takes the
        /// same steps as the paint branch of OnPlainButtonClick. The button's Content, as text, is
        /// used as the category name.
        /// </summary>
        private void ApplyButtonBrushIfChecked(object sender, System.Windows.RoutedEventArgs e) {
            string s = string.Empty;
            System.Windows.Controls.Button btn = (System.Windows.Controls.Button)sender;
            s = btn.Content.ToString();
            if (FourthTabCheckBoxOne.IsChecked == true)
            {
                System.Windows.Media.BrushConverter conv;
                System.Windows.Media.Brush brush;
                conv = new System.Windows.Media.BrushConverter();
                // BrushConverter parses the color string into a Brush. SetGroupBackgrounds uses
                // the same string for its highlight brush, so painted buttons and highlighted tab
                // buttons match.
                brush = (System.Windows.Media.Brush)conv.ConvertFrom(StringTable.mn(1410805843));
                // Colors are reset before ApplyGroupColor runs, so the new brush is set after the
                // reset and is not undone by it.
                this.ResetCategoryColors();
                this.ApplyGroupColor(btn, s, brush);
            }
        }
        
        /// <summary>
        /// Chooses between the two modes. The unchecked test compares with false, so an
        /// indeterminate (null) checkbox goes to the paint branch, not the relabel branch.
        /// </summary>
        private void OnPlainButtonClick(object sender, System.Windows.RoutedEventArgs e) {
            string s = string.Empty;
            System.Windows.Controls.Button btn = (System.Windows.Controls.Button)sender;
            s = btn.Content.ToString();
            if (FourthTabCheckBoxOne.IsChecked == false)
            {
                // Order of steps: show the results view, relabel the three tab buttons for the
                // clicked name's group, highlight the button that shows that name, then filter by
                // it. This branch does not store the name through AppSettings.CurrentCategory.
                this.ShowResultsView();
                this.SetButtonLabelsByGroup(s);
                this.SetGroupBackgrounds(s);
                this.ApplyFilter(s);
            }
            else
            {
                System.Windows.Media.BrushConverter conv;
                System.Windows.Media.Brush brush;
                conv = new System.Windows.Media.BrushConverter();
                brush = (System.Windows.Media.Brush)conv.ConvertFrom(StringTable.mn(1410805843));
                this.ResetCategoryColors();
                this.ApplyGroupColor(btn, s, brush);
            }
        }
        
        /// <summary>
        /// The 18 names form six groups of three. Any name in a group sets the three main tab
        /// buttons to that group's three names, so the clicked name is always on one of them. A
        /// null name or an unknown name leaves the labels unchanged.
        /// </summary>
        private void SetButtonLabelsByGroup(string tview) {
            string s;
            if ((s = tview) != null) {
                // Built once on first use and kept in ResourceTables for later calls. The 18
                // strings must be distinct, because the collection initializer calls
                // Dictionary.Add, which throws on a duplicate key.
                if (ResourceTables.ButtonLabelIndex == null) {
                    ResourceTables.ButtonLabelIndex = new System.Collections.Generic.Dictionary<string, int>(18) {
                            {StringTable.mn(1410802779), 0},
                            {StringTable.mn(1410802767), 1},
                            {StringTable.mn(1410802755), 2},
                            {StringTable.mn(1410802785), 3},
                            {StringTable.mn(1410802807), 4},
                            {StringTable.mn(1410802796), 5},
                            {StringTable.mn(1410802706), 6},
                            {StringTable.mn(1410802694), 7},
                            {StringTable.mn(1410802746), 8},
                            {StringTable.mn(1410802735), 9},
                            {StringTable.mn(1410802910), 10},
                            {StringTable.mn(1410802893), 11},
                            {StringTable.mn(1410802942), 12},
                            {StringTable.mn(1410802926), 13},
                            {StringTable.mn(1410802912), 14},
                            {StringTable.mn(1410802833), 15},
                            {StringTable.mn(1410802822), 16},
                            {StringTable.mn(1410802871), 17},};
                }
                int index;
                if (ResourceTables.ButtonLabelIndex.TryGetValue(s, out index)) {
                    // Cases come in runs of three, one run per group. Most groups label the
                    // buttons in index order. The second group instead puts its index-4 name
                    // first, its index-5 name second and its index-3 name third. For example, the
                    // index-3 name lands on MainTabButtonThree.
                    switch (index) {
                        case 0:
                        case 1:
                        case 2:
                            MainTabButtonOne.Content = StringTable.mn(1410802779);
                            MainTabButtonTwo.Content = StringTable.mn(1410802767);
                            MainTabButtonThree.Content = StringTable.mn(1410802755);
                            break;
                        case 3:
                        case 4:
                        case 5:
                            MainTabButtonOne.Content = StringTable.mn(1410802807);
                            MainTabButtonTwo.Content = StringTable.mn(1410802796);
                            MainTabButtonThree.Content = StringTable.mn(1410802785);
                            break;
                        case 6:
                        case 7:
                        case 8:
                            MainTabButtonOne.Content = StringTable.mn(1410802706);
                            MainTabButtonTwo.Content = StringTable.mn(1410802694);
                            MainTabButtonThree.Content = StringTable.mn(1410802746);
                            break;
                        case 9:
                        case 10:
                        case 11:
                            MainTabButtonOne.Content = StringTable.mn(1410802735);
                            MainTabButtonTwo.Content = StringTable.mn(1410802910);
                            MainTabButtonThree.Content = StringTable.mn(1410802893);
                            break;
                        case 12:
                        case 13:
                        case 14:
                            MainTabButtonOne.Content = StringTable.mn(1410802942);
                            MainTabButtonTwo.Content = StringTable.mn(1410802926);
                            MainTabButtonThree.Content = StringTable.mn(1410802912);
                            break;
                        case 15:
                        case 16:
                        case 17:
                            MainTabButtonOne.Content = StringTable.mn(1410802833);
                            MainTabButtonTwo.Content = StringTable.mn(1410802822);
                            MainTabButtonThree.Content = StringTable.mn(1410802871);
                            break;
                    }
                }
            }
        }
        
        /// <summary>
        /// Highlights the main tab button that shows the given name. It relies on the labels set by
        /// SetButtonLabelsByGroup: the names listed at indices 0-5 are exactly those put on
        /// MainTabButtonOne, 6-11 on Two, and 12-17 on Three.
        /// </summary>
        private void SetGroupBackgrounds(string tview) {
            System.Windows.Media.BrushConverter convbl = new System.Windows.Media.BrushConverter();
            // brushbl is the highlight brush, and brushwh is given to the buttons that are not
            // highlighted.
            System.Windows.Media.Brush brushbl = (System.Windows.Media.Brush)convbl.ConvertFrom(StringTable.mn(1410805843));
            System.Windows.Media.BrushConverter convwh = new System.Windows.Media.BrushConverter();
            System.Windows.Media.Brush brushwh = (System.Windows.Media.Brush)convwh.ConvertFrom(StringTable.mn(1410805829));
            string s;
            if ((s = tview) != null) {
                // This table maps the same 18 names as ButtonLabelIndex but in a different order.
                // Indices 0-5 hold the first-position name of each group, 6-11 the second, and
                // 12-17 the third. The case ranges below rely on that layout.
                if (ResourceTables.GroupBackgroundIndex == null) {
                    ResourceTables.GroupBackgroundIndex = new System.Collections.Generic.Dictionary<string, int>(18) {
                            {StringTable.mn(1410802779), 0},
                            {StringTable.mn(1410802807), 1},
                            {StringTable.mn(1410802706), 2},
                            {StringTable.mn(1410802735), 3},
                            {StringTable.mn(1410802942), 4},
                            {StringTable.mn(1410802833), 5},
                            {StringTable.mn(1410802767), 6},
                            {StringTable.mn(1410802796), 7},
                            {StringTable.mn(1410802694), 8},
                            {StringTable.mn(1410802910), 9},
                            {StringTable.mn(1410802926), 10},
                            {StringTable.mn(1410802822), 11},
                            {StringTable.mn(1410802755), 12},
                            {StringTable.mn(1410802785), 13},
                            {StringTable.mn(1410802746), 14},
                            {StringTable.mn(1410802893), 15},
                            {StringTable.mn(1410802912), 16},
                            {StringTable.mn(1410802871), 17},};
                }
                int index;
                if (ResourceTables.GroupBackgroundIndex.TryGetValue(s, out index)) {
                    // The index divided by 6 gives the button position. For example, index 8 falls
                    // in 6-11, so MainTabButtonTwo gets the highlight and the other two get
                    // brushwh.
                    switch (index) {
                        case 0:
                        case 1:
                        case 2:
                        case 3:
                        case 4:
                        case 5:
                            MainTabButtonOne.Background = brushbl;
                            MainTabButtonTwo.Background = brushwh;
                            MainTabButtonThree.Background = brushwh;
                            break;
                        case 6:
                        case 7:
                        case 8:
                        case 9:
                        case 10:
                        case 11:
                            MainTabButtonOne.Background = brushwh;
                            MainTabButtonTwo.Background = brushbl;
                            MainTabButtonThree.Background = brushwh;
                            break;
                        case 12:
                        case 13:
                        case 14:
                        case 15:
                        case 16:
                        case 17:
                            MainTabButtonOne.Background = brushwh;
                            MainTabButtonTwo.Background = brushwh;
                            MainTabButtonThree.Background = brushbl;
                            break;
                    }
                } else {
                    // For an unknown name, only MainTabButtonOne is set to the highlight brush.
                    // Two and Three keep whatever backgrounds they already had.
                    MainTabButtonOne.Background = brushbl;
                }
            } else {
                // A null name takes the same fallback as an unknown name.
                MainTabButtonOne.Background = brushbl;
            }
            // The first tab is selected on every path, including the null and unknown-name
            // fallbacks.
            MainTabControl.SelectedIndex = 0;
        }
        
        /// <summary>
        /// Undoes the overlay state for the delete popup: closes it, re-enables the six icon
        /// images, shows the two eighth buttons, fades back in and restores full opacity.
        /// </summary>
        private void CloseDialogAndEnableControls(object sender, System.Windows.RoutedEventArgs e) {
            DeletePopup.IsOpen = false;
            IconImageOne.IsEnabled = true;
            IconImageTwo.IsEnabled = true;
            IconImageThree.IsEnabled = true;
            IconImageFour.IsEnabled = true;
            IconImageFive.IsEnabled = true;
            IconImageSix.IsEnabled = true;
            EighthButtonOne.Visibility = System.Windows.Visibility.Visible;
            EighthButtonTwo.Visibility = System.Windows.Visibility.Visible;
            this.FadeIn();
            DimmerBorder.Opacity = 1;
        }
        
        /// <summary>
        /// The DropImport flag is set on every drop, even when the checks below do nothing further.
        /// </summary>
        private void OnFileDropped(object sender, System.Windows.DragEventArgs e) {
            AppSettings.DropImport(true);
            // The view switches to the second tab only when DropImport is true, SearchImport is
            // false and the pin checkbox is unchecked.
            if (AppSettings.DropImport() == true && AppSettings.SearchImport() == false)
            {
                // Compared with false, so an indeterminate pin checkbox also leaves the view where
                // it is.
                if (PinCheckBox.IsChecked == false)
                {
                    this.ResetInputState();
                    this.ShowResultsView();
                    // Hides the expander border and shows the second tab's border before selecting
                    // tab index 1, so that tab opens in its second-tab layout.
                    ExpanderBorderOne.Visibility = System.Windows.Visibility.Hidden;
                    SecondTabBorder.Visibility = System.Windows.Visibility.Visible;
                    MainTabControl.SelectedIndex = 1;
                }
            }
        }
        
        /// <summary>
        /// Moves keyboard focus to the search box.
        /// </summary>
        private void FocusInputBox(object sender, System.Windows.RoutedEventArgs e) {
            SearchBox.Focus();
        }
        
        /// <summary>
        /// Clearing the input works differently depending on the pin checkbox. When it is pinned,
        /// the filter is cleared with an empty string and the result tabs are disabled. When it is
        /// not pinned, the category last stored through AppSettings.CurrentCategory is shown and
        /// filtered again.
        /// </summary>
        private void ClearInputAndReset(object sender, System.Windows.RoutedEventArgs e) {
            SearchBox.Text = string.Empty;
            SearchBox.Focus();
            if (PinCheckBox.IsChecked == true)
            {
                // Unchecking FourthTabCheckBoxOne returns the category buttons to the
                // relabel-and-filter mode before the filter is cleared.
                FourthTabCheckBoxOne.IsChecked = false;
                this.DisableResultTabs();
                this.ApplyFilter(string.Empty);
                this.HideDropTargets();
            }
            else
            {
                StatusLabel.Content = StringTable.mn(1410808371);
                this.EnableResultTabs();
                // The stored category is both shown and used as the filter, so the list matches
                // the last category chosen in the paint mode.
                this.ShowCategoryFor(AppSettings.CurrentCategory());
                this.ApplyFilter(AppSettings.CurrentCategory());
            }
        }
        
        /// <summary>
        /// Clears the search text only. Focus, filters and tab states are left as they are.
        /// </summary>
        private void ClearInputOnMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            SearchBox.Text = string.Empty;
        }
        
        /// <summary>
        /// After the dialog is closed with a file chosen, a LicenceManager is created and held in
        /// SearchState. Its first check runs before anything else, and Validate on the chosen file
        /// runs only if that check returns false. Activate is called only once one of those two
        /// steps has passed, and both Okay and ErrorCouldNotConnect count as success. If Activate
        /// returns any other result, neither the success block nor the failure block runs, so the
        /// window stays at full opacity and unchanged.
        /// </summary>
        private void BrowseForFile(object sender, System.Windows.RoutedEventArgs e) {
            string fn = string.Empty;
            bool continueNonDbProcessing = false;
            // Dims the window while the dialog is open. Choosing a file restores full opacity, and
            // the failure path below dims it again.
            DimmerBorder.Opacity = 0.5;
            Microsoft.Win32.OpenFileDialog op = new Microsoft.Win32.OpenFileDialog();
            op.InitialDirectory = StringTable.mn(1410808539);
            op.FileName = string.Empty;
            op.DefaultExt = StringTable.mn(1410808575);
            op.Filter = StringTable.mn(1410808564);
            // ShowDialog returns a nullable bool. Only true counts as a chosen file. False or null
            // leaves continueNonDbProcessing false, so the failure block runs.
            bool? dialogResult = op.ShowDialog();
            if (dialogResult == true)
            {
                fn = op.FileName;
                DimmerBorder.Opacity = 1;
                bool proceed;
                proceed = false;
                SearchState = new LicenceManager();
                // A true result here skips Validate entirely.
                continueNonDbProcessing = SearchState.__n2c6714a2e8f9e8af0bda6093();
                if (!continueNonDbProcessing)
                {
                    SortState = SearchState.Validate(fn);
                    if (SortState == LicenceResult.Okay)
                    {
                        continueNonDbProcessing = true;
                    }
                    else
                    {
                        continueNonDbProcessing = false;
                    }
                }
                if (continueNonDbProcessing)
                {
                    FilterState = SearchState.Activate(false);
                    if (FilterState == ServiceResult.Okay || FilterState == ServiceResult.ErrorCouldNotConnect)
                    {
                        proceed = true;
                    }
                }
                if (proceed)
                {
                    IsLoaded = true;
                    SeventhText.Visibility = System.Windows.Visibility.Collapsed;
                    SeventhLabelOne.Visibility = System.Windows.Visibility.Visible;
                    SeventhLabelTwo.Visibility = System.Windows.Visibility.Visible;
                    // Both labels show fixed text followed by values read back from SearchState.
                    SeventhLabelOne.Content = StringTable.mn(1410807688) + SearchState.__n392dc97803565256c5dc08f5().ToString();
                    SeventhLabelTwo.Content = StringTable.mn(1410807721) + SearchState.__n2c6714a2e8f9e8af0bda6093().ToString();
                    // Grays and disables SeventhButton once loading succeeds.
                    SeventhButton.Foreground = System.Windows.Media.Brushes.Gray;
                    SeventhButton.IsEnabled = false;
                    // The search runs again on both the success path and the failure path, using
                    // the category stored through AppSettings.CurrentCategory.
                    this.RunSearch(AppSettings.CurrentCategory());
                }
            }
            // Runs when the dialog was not confirmed or the checks failed. It opens SeventhPopup
            // in the same overlay state that ShowResultsSummary uses, and CloseFileDialogOverlay
            // undoes it.
            if (dialogResult == false || continueNonDbProcessing == false)
            {
                DimmerBorder.Opacity = 0.5;
                IsLoaded = false;
                SeventhPopup.IsOpen = true;
                IconImageOne.IsEnabled = false;
                IconImageTwo.IsEnabled = false;
                IconImageThree.IsEnabled = false;
                IconImageFour.IsEnabled = false;
                IconImageFive.IsEnabled = false;
                IconImageSix.IsEnabled = false;
                EighthButtonOne.Visibility = System.Windows.Visibility.Hidden;
                EighthButtonTwo.Visibility = System.Windows.Visibility.Hidden;
                this.FadeOut();
                this.RunSearch(AppSettings.CurrentCategory());
            }
        }
        
        /// <summary>
        /// Undoes the overlay state set by the failure path of BrowseForFile and closes
        /// SeventhPopup. IsLoaded is left as the failure path set it.
        /// </summary>
        private void CloseFileDialogOverlay(object sender, System.Windows.RoutedEventArgs e) {
            DimmerBorder.Opacity = 1;
            IconImageOne.IsEnabled = true;
            IconImageTwo.IsEnabled = true;
            IconImageThree.IsEnabled = true;
            IconImageFour.IsEnabled = true;
            IconImageFive.IsEnabled = true;
            IconImageSix.IsEnabled = true;
            this.FadeIn();
            EighthButtonOne.Visibility = System.Windows.Visibility.Visible;
            EighthButtonTwo.Visibility = System.Windows.Visibility.Visible;
            SeventhPopup.IsOpen = false;
        }
        
        /// <summary>
        /// Clears the search text only, like ClearInputOnMouseDown.
        /// </summary>
        private void ClearInputOnClick(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            SearchBox.Text = string.Empty;
        }
        
        /// <summary>
        /// Differs from OnAlternateButtonClicked in two ways. ResetCategoryColors runs before the
        /// mode check, so colors are reset in both modes. In the paint mode, focus also returns to
        /// the search box afterward.
        /// </summary>
        private void OnSelectButtonClicked(object sender, System.Windows.RoutedEventArgs e) {
            string s = string.Empty;
            System.Windows.Controls.Button btn = (System.Windows.Controls.Button)sender;
            s = btn.Content.ToString();
            this.ResetCategoryColors();
            if (FourthTabCheckBoxOne.IsChecked == false)
            {
                this.ShowResultsView();
                this.SetButtonLabelsByGroup(s);
                this.SetGroupBackgrounds(s);
                this.ApplyFilter(s);
            }
            else
            {
                System.Windows.Media.BrushConverter conv;
                System.Windows.Media.Brush brush;
                conv = new System.Windows.Media.BrushConverter();
                brush = (System.Windows.Media.Brush)conv.ConvertFrom(StringTable.mn(1410805843));
                this.ApplyGroupColor(btn, s, brush);
                SearchBox.Focus();
            }
        }
        
        /// <summary>
        /// Takes the same steps, in the same order, as OnPlainButtonClick.
        /// </summary>
        private void OnAlternateButtonClicked(object sender, System.Windows.RoutedEventArgs e) {
            string s = string.Empty;
            System.Windows.Controls.Button btn = (System.Windows.Controls.Button)sender;
            s = btn.Content.ToString();
            if (FourthTabCheckBoxOne.IsChecked == false)
            {
                this.ShowResultsView();
                this.SetButtonLabelsByGroup(s);
                this.SetGroupBackgrounds(s);
                this.ApplyFilter(s);
            }
            else
            {
                System.Windows.Media.BrushConverter conv;
                System.Windows.Media.Brush brush;
                conv = new System.Windows.Media.BrushConverter();
                brush = (System.Windows.Media.Brush)conv.ConvertFrom(StringTable.mn(1410805843));
                this.ResetCategoryColors();
                this.ApplyGroupColor(btn, s, brush);
            }
        }
        
        /// <summary>
        /// Paints the button, filters by the category's name, and stores that name through
        /// AppSettings.CurrentCategory so that ClearInputAndReset and later searches restore it.
        /// A null name or an unknown name falls back to filtering by the first category, without
        /// painting the button and without storing anything.
        /// </summary>
        private void ApplyGroupColor(System.Windows.Controls.Button button, string group, System.Windows.Media.Brush brush) {
            string s;
            if ((s = group) != null) {
                // Same name-to-index order as ButtonLabelIndex. Each case filters by, and stores, the
                // name at its own index.
                if (ResourceTables.GroupColorIndex == null) {
                    ResourceTables.GroupColorIndex = new System.Collections.Generic.Dictionary<string, int>(18) {
                            {StringTable.mn(1410802779), 0},
                            {StringTable.mn(1410802767), 1},
                            {StringTable.mn(1410802755), 2},
                            {StringTable.mn(1410802785), 3},
                            {StringTable.mn(1410802807), 4},
                            {StringTable.mn(1410802796), 5},
                            {StringTable.mn(1410802706), 6},
                            {StringTable.mn(1410802694), 7},
                            {StringTable.mn(1410802746), 8},
                            {StringTable.mn(1410802735), 9},
                            {StringTable.mn(1410802910), 10},
                            {StringTable.mn(1410802893), 11},
                            {StringTable.mn(1410802942), 12},
                            {StringTable.mn(1410802926), 13},
                            {StringTable.mn(1410802912), 14},
                            {StringTable.mn(1410802833), 15},
                            {StringTable.mn(1410802822), 16},
                            {StringTable.mn(1410802871), 17},};
                }
                int i;
                if (ResourceTables.GroupColorIndex.TryGetValue(s, out i)) {
                    // Every case takes the same three steps with its own name. For example, the
                    // index-3 name paints the button, filters by that name and stores it as the
                    // current category.
                    switch (i) {
                        case 0:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802779));
                            AppSettings.CurrentCategory(StringTable.mn(1410802779));
                            break;
                        case 1:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802767));
                            AppSettings.CurrentCategory(StringTable.mn(1410802767));
                            break;
                        case 2:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802755));
                            AppSettings.CurrentCategory(StringTable.mn(1410802755));
                            break;
                        case 3:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802785));
                            AppSettings.CurrentCategory(StringTable.mn(1410802785));
                            break;
                        case 4:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802807));
                            AppSettings.CurrentCategory(StringTable.mn(1410802807));
                            break;
                        case 5:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802796));
                            AppSettings.CurrentCategory(StringTable.mn(1410802796));
                            break;
                        case 6:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802706));
                            AppSettings.CurrentCategory(StringTable.mn(1410802706));
                            break;
                        case 7:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802694));
                            AppSettings.CurrentCategory(StringTable.mn(1410802694));
                            break;
                        case 8:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802746));
                            AppSettings.CurrentCategory(StringTable.mn(1410802746));
                            break;
                        case 9:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802735));
                            AppSettings.CurrentCategory(StringTable.mn(1410802735));
                            break;
                        case 10:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802910));
                            AppSettings.CurrentCategory(StringTable.mn(1410802910));
                            break;
                        case 11:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802893));
                            AppSettings.CurrentCategory(StringTable.mn(1410802893));
                            break;
                        case 12:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802942));
                            AppSettings.CurrentCategory(StringTable.mn(1410802942));
                            break;
                        case 13:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802926));
                            AppSettings.CurrentCategory(StringTable.mn(1410802926));
                            break;
                        case 14:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802912));
                            AppSettings.CurrentCategory(StringTable.mn(1410802912));
                            break;
                        case 15:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802833));
                            AppSettings.CurrentCategory(StringTable.mn(1410802833));
                            break;
                        case 16:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802822));
                            AppSettings.CurrentCategory(StringTable.mn(1410802822));
                            break;
                        case 17:
                            button.Background = brush;
                            this.ApplyFilter(StringTable.mn(1410802871));
                            AppSettings.CurrentCategory(StringTable.mn(1410802871));
                            break;
                    }
                } else {
                    this.ApplyFilter(StringTable.mn(1410802779));
                }
            } else {
                this.ApplyFilter(StringTable.mn(1410802779));
            }
        }
        
        /// <summary>
        /// Each handler in this series fills one system-information list. The old collection is
        /// cleared and then replaced with a fresh one from SystemInfoLists, and the list is bound
        /// to the new collection. The placeholder button is swapped for the list border only when
        /// at least one item came back. An empty result leaves the button visible.
        /// </summary>
        private void PopulateList01(object sender, System.Windows.RoutedEventArgs e) {
            ListOneItems.Clear();
            // Clear acts on the old collection before the field is replaced. The list is then
            // rebound to the new collection, so Items.Count below reflects what SystemInfoLists
            // returned.
            ListOneItems = SystemInfoLists.ci();
            ThirdTabListOne.ItemsSource = ListOneItems;
            ThirdTabListOne.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListOne.Items.Count > 0)
            {
                ThirdTabButtonOne.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderOne.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList02(object sender, System.Windows.RoutedEventArgs e) {
            ListTwoItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListTwoItems = SystemInfoLists.ca();
            ThirdTabListTwo.ItemsSource = ListTwoItems;
            ThirdTabListTwo.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListTwo.Items.Count > 0)
            {
                ThirdTabButtonTwo.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderTwo.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList03(object sender, System.Windows.RoutedEventArgs e) {
            ListThreeItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListThreeItems = SystemInfoLists.cc();
            ThirdTabListThree.ItemsSource = ListThreeItems;
            ThirdTabListThree.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListThree.Items.Count > 0)
            {
                ThirdTabButtonThree.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderThree.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList04(object sender, System.Windows.RoutedEventArgs e) {
            ListFourItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListFourItems = SystemInfoLists.cb();
            ThirdTabListFour.ItemsSource = ListFourItems;
            ThirdTabListFour.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListFour.Items.Count > 0)
            {
                ThirdTabButtonFour.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderFour.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList05(object sender, System.Windows.RoutedEventArgs e) {
            ListFiveItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListFiveItems = SystemInfoLists.cd();
            ThirdTabListFive.ItemsSource = ListFiveItems;
            ThirdTabListFive.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListFive.Items.Count > 0)
            {
                ThirdTabButtonFive.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderFive.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList06(object sender, System.Windows.RoutedEventArgs e) {
            ListSixItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListSixItems = SystemInfoLists.cj();
            ThirdTabListSix.ItemsSource = ListSixItems;
            ThirdTabListSix.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListSix.Items.Count > 0)
            {
                ThirdTabButtonSix.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderSix.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList07(object sender, System.Windows.RoutedEventArgs e) {
            ListSevenItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListSevenItems = SystemInfoLists.ck();
            ThirdTabListSeven.ItemsSource = ListSevenItems;
            ThirdTabListSeven.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListSeven.Items.Count > 0)
            {
                ThirdTabButtonSeven.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderSeven.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        /// <summary>
        /// Differs from the other list handlers. After fetching, it appends one more line of fixed
        /// text followed by the service pack string. Because that line is always added, the count
        /// check below always passes, and the placeholder button is always swapped for the border.
        /// </summary>
        private void PopulatePrefixedList(object sender, System.Windows.RoutedEventArgs e) {
            ListEightItems.Clear();
            string servicePack = string.Empty;
            ListEightItems = SystemInfoLists.bz();
            servicePack = GetWindowsServicePack();
            ListEightItems.Add(StringTable.mn(1410808310) + servicePack);
            ThirdTabListEight.ItemsSource = ListEightItems;
            ThirdTabListEight.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListEight.Items.Count > 0)
            {
                ThirdTabButtonEight.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderEight.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList09(object sender, System.Windows.RoutedEventArgs e) {
            ListNineItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListNineItems = SystemInfoLists.cf();
            ThirdTabListNine.ItemsSource = ListNineItems;
            ThirdTabListNine.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListNine.Items.Count > 0)
            {
                ThirdTabButtonNine.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderNine.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList10(object sender, System.Windows.RoutedEventArgs e) {
            ListTenItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListTenItems = SystemInfoLists.ch();
            ThirdTabListTen.ItemsSource = ListTenItems;
            ThirdTabListTen.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListTen.Items.Count > 0)
            {
                ThirdTabButtonTen.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderTen.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList11(object sender, System.Windows.RoutedEventArgs e) {
            ListElevenItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListElevenItems = SystemInfoLists.ce();
            ThirdTabListEleven.ItemsSource = ListElevenItems;
            ThirdTabListEleven.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListEleven.Items.Count > 0)
            {
                ThirdTabButtonEleven.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderEleven.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void PopulateList12(object sender, System.Windows.RoutedEventArgs e) {
            ListTwelveItems.Clear();
            // Same steps as PopulateList01, with a different SystemInfoLists source.
            ListTwelveItems = SystemInfoLists.cg();
            ThirdTabListTwelve.ItemsSource = ListTwelveItems;
            ThirdTabListTwelve.Visibility = System.Windows.Visibility.Visible;
            if (ThirdTabListTwelve.Items.Count > 0)
            {
                ThirdTabButtonTwelve.Visibility = System.Windows.Visibility.Collapsed;
                ThirdTabBorderTwelve.Visibility = System.Windows.Visibility.Visible;
            }
        }
        
        private void OnHelpKeyPressed(object sender, System.Windows.Input.KeyEventArgs e) {
            // Responds only to F1. Other keys pass through untouched.
            if (e.Key == System.Windows.Input.Key.F1)
            {
                Help child = new Help();
                // Owned by this window and centered on it. Show is non-modal, so each F1 press
                // opens another Help window while the main window stays usable.
                child.Owner = this;
                child.Height = 350;
                child.Width = 350;
                child.ShowInTaskbar = false;
                child.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;
                child.Show();
            }
        }
        
        /// <summary>
        /// Opens a non-modal SettingsHelp window, owned by this window and centered on it. Each
        /// call creates a new window.
        /// </summary>
        private void ShowSettingsHelp(object sender, System.Windows.RoutedEventArgs e) {
            SettingsHelp child = new SettingsHelp();
            child.Owner = this;
            child.Height = 350;
            child.Width = 350;
            child.ShowInTaskbar = false;
            child.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;
            child.Show();
        }
        
        private void ResetTabStates(object sender, System.Windows.RoutedEventArgs e) {
            // Acts only when FourthTabCheckBoxOne is checked. It unchecks the pin checkbox, then
            // re-enables the two tabs whose Name matches either string and sets their text to
            // black.
            if (FourthTabCheckBoxOne.IsChecked == true)
            {
                PinCheckBox.IsChecked = false;
                int x = 0;
                // The foreach casts every item to TabItem, so MainTabControl.Items must hold only
                // TabItems. The counter x moves in step with the loop, so Items[x] is the current
                // tab.
                foreach (System.Windows.Controls.TabItem tab in MainTabControl.Items)
                {
                    if (tab.Name == StringTable.mn(1410806198) || tab.Name == StringTable.mn(1410806186))
                    {
                        ((System.Windows.Controls.TabItem)MainTabControl.Items[x]).Foreground = System.Windows.Media.Brushes.Black;
                        ((System.Windows.Controls.TabItem)MainTabControl.Items[x]).IsEnabled = true;
                    }
                    x += 1;
                }
            }
        }
        
        private void HighlightOnMouseEnter(object sender, System.Windows.Input.MouseEventArgs e) {
            // Sets the hover color only. Nothing here sets it back.
            DeleteConfirmButton.Background = global::System.Windows.Media.Brushes.LightSalmon;
        }
        
        private void SetSecondCheckFromFirst(object sender, System.Windows.RoutedEventArgs e) {
            // Copies the state across. An indeterminate (null) state is not true, so it makes
            // IncludeSubfoldersCheckBox unchecked.
            if (FourthTabCheckBoxThree.IsChecked == true)
            {
                IncludeSubfoldersCheckBox.IsChecked = true;
            }
            else
            {
                IncludeSubfoldersCheckBox.IsChecked = false;
            }
        }
        
        private void SetFirstCheckFromSecond(object sender, System.Windows.RoutedEventArgs e) {
            // Mirror of SetSecondCheckFromFirst in the other direction. A null state unchecks
            // FourthTabCheckBoxThree.
            if (IncludeSubfoldersCheckBox.IsChecked == true)
            {
                FourthTabCheckBoxThree.IsChecked = true;
            }
            else
            {
                FourthTabCheckBoxThree.IsChecked = false;
            }
        }
        
        /// <summary>
        /// Builds a two-column report table (path first, then title) of catalogue rows whose path
        /// is not an existing file and contains neither of two markers. Those rows are removed, the
        /// table is saved as XML, the search runs again, and the count and the report are shown.
        /// </summary>
        private void ExportMissingFilesReport(object sender, System.Windows.RoutedEventArgs e) {
            System.Data.DataTable missingEntries = new System.Data.DataTable();
            missingEntries.Columns.Add(StringTable.mn(1410807463), typeof(string));
            missingEntries.Columns.Add(StringTable.mn(1410807644), typeof(string));
            string title = string.Empty;
            string entryPath = string.Empty;
            int removedCount = 0;
            System.Collections.Generic.List<System.Data.DataRow> toRemove = new System.Collections.Generic.List<System.Data.DataRow>();
            foreach (System.Data.DataRow dr in CatalogueTable.Rows)
            {
                entryPath = string.Empty;
                title = dr[StringTable.mn(1410803909)].ToString();
                entryPath = dr[StringTable.mn(1410805203)].ToString();
                // File.Exists is false for a directory, an empty string or a malformed path, so
                // such rows are candidates too unless a marker below spares them.
                if (!System.IO.File.Exists(entryPath))
                {
                    if (!entryPath.Contains(StringTable.mn(1410808473)))
                    {
                        if (!entryPath.Contains(StringTable.mn(1410808463)))
                        {
                            // Each removed row is recorded in the report and counted. removedCount
                            // always equals the number of report rows.
                            missingEntries.Rows.Add(entryPath, title);
                            toRemove.Add(dr);
                            removedCount += 1;
                        }
                    }
                }
            }
            // Rows are removed in a second loop because removing them inside the first would
            // change the collection being enumerated.
            foreach (System.Data.DataRow dr in toRemove)
            {
                CatalogueTable.Rows.Remove(dr);
            }
            // DataTable.WriteXml needs a table name, so one is set before writing. Writing
            // replaces the file's contents with the pruned table.
            CatalogueTable.TableName = StringTable.mn(1410804562);
            CatalogueTable.WriteXml(StringTable.mn(1410805153));
            // Runs the search again with the stored category so the visible results no longer
            // include the removed rows.
            this.RunSearch(AppSettings.CurrentCategory());
            this.ShowResultsSummary(removedCount, missingEntries);
        }
        
        /// <summary>
        /// Clears both text blocks, then adds a bold heading and a fixed line followed by the count
        /// in bold. The report is shown through a DataView sorted ascending by its title column,
        /// and the window then enters the overlay state that CloseResultsOverlay undoes.
        /// </summary>
        private void ShowResultsSummary(int count, System.Data.DataTable table) {
            // Setting Text to empty also clears any inlines left from an earlier call, so the Add
            // calls below do not stack onto old content.
            SixthPopupTextOne.Text = string.Empty;
            SixthPopupTextTwo.Text = string.Empty;
            SixthPopupTextOne.TextWrapping = System.Windows.TextWrapping.NoWrap;
            SixthPopupTextOne.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(StringTable.mn(1410808452))));
            SixthPopupTextTwo.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410808493)));
            SixthPopupTextTwo.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(count.ToString())));
            System.Data.DataView dv = new System.Data.DataView(table);
            // An empty filter keeps every row of the report.
            dv.RowFilter = string.Empty;
            dv.Sort = StringTable.mn(1410807644);
            SixthPopupList.ItemsSource = dv;
            IconImageOne.IsEnabled = false;
            IconImageTwo.IsEnabled = false;
            IconImageThree.IsEnabled = false;
            IconImageFour.IsEnabled = false;
            IconImageFive.IsEnabled = false;
            IconImageSix.IsEnabled = false;
            EighthButtonOne.Visibility = System.Windows.Visibility.Hidden;
            EighthButtonTwo.Visibility = System.Windows.Visibility.Hidden;
            DimmerBorder.Opacity = 0.5;
            SixthPopup.IsOpen = true;
            this.FadeOut();
        }
        
        /// <summary>
        /// Undoes the overlay state set by ShowResultsSummary and closes SixthPopup.
        /// </summary>
        private void CloseResultsOverlay(object sender, System.Windows.RoutedEventArgs e) {
            SixthPopup.IsOpen = false;
            IconImageOne.IsEnabled = true;
            IconImageTwo.IsEnabled = true;
            IconImageThree.IsEnabled = true;
            IconImageFour.IsEnabled = true;
            IconImageFive.IsEnabled = true;
            IconImageSix.IsEnabled = true;
            EighthButtonOne.Visibility = System.Windows.Visibility.Visible;
            EighthButtonTwo.Visibility = System.Windows.Visibility.Visible;
            this.FadeIn();
            DimmerBorder.Opacity = 1;
        }
        
        /// <summary>
        /// Undoes the overlay state for PreviewPopup. It also checks SortBySizeRadio, so that
        /// choice is reset each time this overlay closes.
        /// </summary>
        private void CloseResetOverlay(object sender, System.Windows.RoutedEventArgs e) {
            PreviewPopup.IsOpen = false;
            this.FadeIn();
            IconImageOne.IsEnabled = true;
            IconImageTwo.IsEnabled = true;
            IconImageThree.IsEnabled = true;
            IconImageFour.IsEnabled = true;
            IconImageFive.IsEnabled = true;
            IconImageSix.IsEnabled = true;
            SortBySizeRadio.IsChecked = true;
            EighthButtonOne.Visibility = System.Windows.Visibility.Visible;
            EighthButtonTwo.Visibility = System.Windows.Visibility.Visible;
            DimmerBorder.Opacity = 1;
        }
        
        /// <summary>
        /// InitializeComponent
        /// </summary>
        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        public void InitializeComponent() {
            if (IsClosing) {
                return;
            }
            IsClosing = true;
            System.Uri resourceLocater = new System.Uri(StringTable.mn(1410808653), System.UriKind.Relative);
            System.Windows.Application.LoadComponent(this, resourceLocater);
        }
    }
}
