/*
 * Sorts items dropped on the window into catalogued and new entries by looking each one up in
 * CatalogueTable. Catalogued items are bound to ScanResultsList and new ones to ExpanderListOne,
 * and a form then saves new entries one at a time. A save validates the form, copies its values
 * into the static ItemCache and AppSettings, appends a row built from them to CatalogueTable,
 * writes the table to XML, removes the item from the pending list, shows a summary popup and
 * searches the saved category. Flags set during a drop, such as DropImport and
 * PageRanges.ShortcutDropped, later decide which list DeleteSelectedRow edits and whether
 * ShowSummary runs the shortcut file actions.
 */
using System;
using System.CodeDom.Compiler;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Shapes;

namespace Concord {
    /// <summary>
    /// Interaction logic for Window1.xaml
    /// </summary>
    public sealed partial class Window1 : Window {
        /// <summary>
        /// Returns the category column of the row in table that matches key, or the empty string
        /// when no row matches. The key is spliced straight into a RowFilter expression. Before
        /// that, any occurrence of the StringTable string that ends the expression is replaced
        /// inside the key by another StringTable string.
        /// </summary>
        private static string LookupEntryCategory(string key, System.Data.DataTable table) {
            string value = string.Empty;
            System.Data.DataView view = new System.Data.DataView(table);
            if (key.Contains(StringTable.mn(1410805605))) {
                key = key.Replace(StringTable.mn(1410805605), StringTable.mn(1410807553));
            }
            view.RowFilter = StringTable.mn(1410807608) + key + StringTable.mn(1410805605);
            // Each matching row overwrites value, so with several matches the last row in the
            // view's order wins.
            foreach (System.Data.DataRowView row in view) {
                value = row[StringTable.mn(1410803942)].ToString();
            }
            return value;
        }
        /// <summary>
        /// Sorts dropped items into known and new tables against CatalogueTable, then binds both grids
        /// and updates the counts. Text drops and file drops are handled as separate branches, and
        /// each branch is gated by its own AppSettings flag.
        /// </summary>
        private void OnFilesDropped(object sender, System.Windows.DragEventArgs e) {
            // Marks the pending list as coming from a drop. After a save, DeleteSelectedRow reads
            // this flag to edit DroppedItemsView rather than FoundItemsView.
            AppSettings.DropImport(true);
            // The previous pending list is cleared and the settings inputs are grayed out before
            // the drop is read. They are enabled again through EnableActionButtons when the user
            // resets or starts a new entry.
            this.ExpanderListOne.ItemsSource = null;
            this.DisableActionButtons();
            // Both tables get the same six string columns in the same order. Every Rows.Add below
            // passes values by position: path, display name, version, path again, file name and
            // category.
            System.Data.DataTable newFiles = new System.Data.DataTable();
            newFiles.Columns.Add(StringTable.mn(1410807463), typeof(string));
            newFiles.Columns.Add(StringTable.mn(1410807644), typeof(string));
            newFiles.Columns.Add(StringTable.mn(1410802987), typeof(string));
            newFiles.Columns.Add(StringTable.mn(1410807630), typeof(string));
            newFiles.Columns.Add(StringTable.mn(1410805901), typeof(string));
            newFiles.Columns.Add(StringTable.mn(1410805504), typeof(string));
            System.Data.DataTable knownFiles = new System.Data.DataTable();
            knownFiles.Columns.Add(StringTable.mn(1410807463), typeof(string));
            knownFiles.Columns.Add(StringTable.mn(1410807644), typeof(string));
            knownFiles.Columns.Add(StringTable.mn(1410802987), typeof(string));
            knownFiles.Columns.Add(StringTable.mn(1410807630), typeof(string));
            knownFiles.Columns.Add(StringTable.mn(1410805901), typeof(string));
            knownFiles.Columns.Add(StringTable.mn(1410805504), typeof(string));
            // Per-item working values. The file branch resets all of them except isKnown at the
            // top of each pass.
            string path = string.Empty;
            string version = string.Empty;
            string fileName = string.Empty;
            string displayName = string.Empty;
            string category = string.Empty;
            int knownCount = 0;
            int newCount = 0;
            int totalCount = 0;
            bool isKnown = false;
            // totalCount is set to 1 before the content check. A text drop that contains neither
            // accepted string is therefore reported as 1 total, 0 known and 0 new, and no row is
            // added.
            if (AppSettings.IsTextDrop()) {
                totalCount = 1;
                // GetData returns null when no string format is present, and ToUpper would then
                // throw. This branch relies on IsTextDrop() only being true for text drops.
                string droppedText = e.Data.GetData(typeof(string)) as string;
                // The dropped text is upper-cased before both Contains checks, so the case of the
                // dropped text does not matter.
                if (droppedText.ToUpper().Contains(StringTable.mn(1410805950)) || droppedText.ToUpper().Contains(StringTable.mn(1410805940))) {
                    path = droppedText;
                    PageRanges.TextDropped(true);
                    // RowExists decides whether the item is known or new. Known entries take their
                    // display name and category from the catalogue, while new ones show the raw
                    // text and keep an empty category.
                    isKnown = DataTableHelpers.RowExists(path, CatalogueTable);
                    if (isKnown == true) {
                        knownCount = knownCount + 1;
                    }
                    if (isKnown == false) {
                        newCount = newCount + 1;
                    }
                    // A text drop has no file to read a version from, so the version column gets a
                    // fixed StringTable value.
                    version = StringTable.mn(1410805169);
                    fileName = path;
                    if (isKnown == true) {
                        displayName = LookupEntryName(path, CatalogueTable);
                        category = Concord.Window1.LookupEntryCategory(path, CatalogueTable);
                        knownFiles.Rows.Add(path, displayName, version, path, fileName, category);
                    } else {
                        displayName = path;
                        newFiles.Rows.Add(path, displayName, version, path, fileName, category);
                    }
                }
            }
            // This flag is checked independently of IsTextDrop, so if both are true both branches
            // run. In that case a non-empty file list replaces the total of 1 set for the text.
            if (AppSettings.IsFileDrop()) {
                // This is the file-drop branch. The cast assumes FileDrop data is present whenever
                // IsFileDrop() is true.
                string[] droppedFiles = (string[])e.Data.GetData(System.Windows.DataFormats.FileDrop);
                // With an empty array, totalCount keeps its earlier value and no rows are added.
                if (droppedFiles.Length > 0) {
                    totalCount = droppedFiles.Length;
                    for (int index = 0; index < droppedFiles.Length; index = index + 1) {
                        path = string.Empty;
                        version = string.Empty;
                        fileName = string.Empty;
                        displayName = string.Empty;
                        category = string.Empty;
                        // When ReadDroppedFiles is false, no row is added for the item, but it is
                        // still counted below.
                        if (AppSettings.ReadDroppedFiles()) {
                            string extension = System.IO.Path.GetExtension(droppedFiles[index]);
                            path = droppedFiles[index];
                            // Path.GetExtension includes the leading dot, for example ".txt" for
                            // "notes.txt". A file without an extension gets a StringTable
                            // substitute, so the upper-cased comparisons below always work on a
                            // non-empty value.
                            if (extension == string.Empty) {
                                extension = StringTable.mn(1410804677);
                            }
                            string upperExtension = extension.ToUpper();
                            if (upperExtension == StringTable.mn(1410805148)) {
                                PageRanges.ProgramDropped(true);
                                fileName = FileHelpers.GetFileName(path);
                                isKnown = DataTableHelpers.RowExists(path, CatalogueTable);
                                FileHelpers.GetFileDescription(path);
                                version = FileHelpers.GetFileVersion(path);
                                fileName = FileHelpers.GetFileName(path);
                                if (isKnown == true) {
                                    displayName = LookupEntryName(path, CatalogueTable);
                                    category = Concord.Window1.LookupEntryCategory(path, CatalogueTable);
                                    knownFiles.Rows.Add(path, displayName, version, path, fileName, category);
                                } else {
                                    displayName = System.IO.Path.GetFileNameWithoutExtension(path);
                                    newFiles.Rows.Add(path, displayName, version, path, fileName, category);
                                }
                            } else if (upperExtension == StringTable.mn(1410806111)) {
                                PageRanges.ShortcutDropped(true);
                                IWshRuntimeLibrary.IWshShell shell = new IWshRuntimeLibrary.WshShellClass();
                                // CreateShortcut on the dropped path loads that existing
                                // shortcut's properties, so TargetPath below is read from it.
                                IWshRuntimeLibrary.IWshShortcut shortcut = shell.CreateShortcut(droppedFiles[index]) as IWshRuntimeLibrary.IWshShortcut;
                                path = shortcut.TargetPath;
                                string shortcutPath = shortcut.FullName;
                                ItemCache.ShortcutPath(shortcutPath);
                                ItemCache.ShortcutTarget(shortcut.TargetPath);
                                string linkPath = droppedFiles[index];
                                // The link name is everything after the last separator. For a
                                // 20-character path whose last separator is at index 9, this takes
                                // Substring(10, 10). When no separator is found, LastIndexOf gives
                                // -1 and Substring(0, length) keeps the whole string.
                                int lastSeparator = linkPath.LastIndexOf(StringTable.mn(1410806100));
                                int length = linkPath.Length;
                                string linkName = linkPath.Substring(lastSeparator + 1, length - (lastSeparator + 1));
                                ItemCache.LinkName(linkName);
                                isKnown = DataTableHelpers.RowExists(path, CatalogueTable);
                                FileHelpers.GetFileDescription(path);
                                version = FileHelpers.GetFileVersion(path);
                                // For a shortcut, the file-name column holds the link's own name
                                // rather than the target's.
                                fileName = linkName;
                                if (isKnown == true && shortcut != null) {
                                    displayName = LookupEntryName(path, CatalogueTable);
                                    category = Concord.Window1.LookupEntryCategory(path, CatalogueTable);
                                    knownFiles.Rows.Add(path, displayName, version, path, fileName, category);
                                }
                                if (isKnown == false && shortcut != null) {
                                    displayName = System.IO.Path.GetFileNameWithoutExtension(path);
                                    newFiles.Rows.Add(path, displayName, version, path, fileName, category);
                                }
                            } else {
                                // Any other file gets a fixed StringTable version. A catalogued
                                // path containing one particular StringTable string is shown by
                                // its full path with an empty category instead of being looked up.
                                isKnown = DataTableHelpers.RowExists(path, CatalogueTable);
                                version = StringTable.mn(1410805169);
                                fileName = FileHelpers.GetFileName(path);
                                if (isKnown == true) {
                                    if (path.ToUpper().Contains(StringTable.mn(1410806092))) {
                                        displayName = path;
                                    } else {
                                        displayName = LookupEntryName(path, CatalogueTable);
                                        category = Concord.Window1.LookupEntryCategory(path, CatalogueTable);
                                    }
                                    knownFiles.Rows.Add(path, displayName, version, path, fileName, category);
                                } else {
                                    // Only the last extension is stripped, so a path ending in
                                    // "report.v2.txt" is shown as "report.v2".
                                    displayName = System.IO.Path.GetFileNameWithoutExtension(path);
                                    newFiles.Rows.Add(path, displayName, version, path, fileName, category);
                                }
                            }
                        }
                        // isKnown is not reset at the top of each pass. If ReadDroppedFiles() is false,
                        // the item is counted using the previous item's result, or false for the
                        // first item.
                        if (isKnown == true) {
                            knownCount = knownCount + 1;
                        }
                        if (isKnown == false) {
                            newCount = newCount + 1;
                        }
                    }
                }
            }
            // Catalogued items go to ScanResultsList, and new items go to ExpanderListOne, the
            // list the save form works through.
            this.BindResultsGrid(knownFiles);
            this.BindPreviewGrid(newFiles);
            this.UpdateStatusLabels(totalCount, knownCount, newCount);
        }
        /// <summary>
        /// Rebinds ScanResultsList to a fresh unfiltered view sorted on the second column, the
        /// column that receives the display name in OnFilesDropped.
        /// </summary>
        private void BindResultsGrid(System.Data.DataTable table) {
            this.ScanResultsList.ItemsSource = null;
            System.Data.DataView view = new System.Data.DataView(table);
            view.RowFilter = string.Empty;
            view.Sort = StringTable.mn(1410807644);
            this.ScanResultsList.ItemsSource = view;
        }
        /// <summary>
        /// Binds the new items the same way as the results grid, then sizes the horizontal scroll
        /// bar to the number of rows.
        /// </summary>
        private void BindPreviewGrid(System.Data.DataTable table) {
            this.ExpanderListOne.ItemsSource = null;
            // DroppedItemsView is kept as a field because DeleteSelectedRow rebuilds it after each
            // saved item.
            this.DroppedItemsView = new System.Data.DataView(table);
            this.DroppedItemsView.RowFilter = string.Empty;
            this.DroppedItemsView.Sort = StringTable.mn(1410807644);
            this.ExpanderListOne.ItemsSource = this.DroppedItemsView;
            // One row hides the horizontal scroll bar and more than one shows it. An empty view
            // leaves the previous setting in place.
            if (this.DroppedItemsView.Count == 1) {
                this.ExpanderListOne.SetValue(System.Windows.Controls.ScrollViewer.HorizontalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Hidden);
            }
            if (this.DroppedItemsView.Count > 1) {
                this.ExpanderListOne.SetValue(System.Windows.Controls.ScrollViewer.HorizontalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Visible);
            }
        }
        /// <summary>
        /// Grays and disables the settings inputs while dropped items are pending. CancelButton and
        /// NextButton are left as they are.
        /// </summary>
        private void DisableActionButtons() {
            this.ScanLabelOne.Content = string.Empty;
            this.SettingsLabelOne.Foreground = System.Windows.Media.Brushes.Gray;
            this.SettingsLabelTwo.Foreground = System.Windows.Media.Brushes.Gray;
            this.NameFilterBox.IsEnabled = false;
            this.SettingsLabelFour.Foreground = System.Windows.Media.Brushes.Gray;
            this.SettingsTextBoxTwo.Foreground = System.Windows.Media.Brushes.Gray;
            this.LocationCombo.IsEnabled = false;
            this.SettingsLabelFive.Foreground = System.Windows.Media.Brushes.Gray;
            this.SettingsBrowseButton.IsEnabled = false;
            this.SettingsLabelSix.Foreground = System.Windows.Media.Brushes.Gray;
            this.IncludeSubfoldersCheck.IsEnabled = false;
        }
        /// <summary>
        /// Restores the settings inputs and clears the three drop flags, so OnFilesDropped takes a
        /// branch again only once those flags are set anew. It also unchecks
        /// IncludeSubfoldersCheck, enables CancelButton and disables NextButton.
        /// </summary>
        private void EnableActionButtons() {
            AppSettings.IsTextDrop(false);
            AppSettings.IsFileDrop(false);
            AppSettings.ReadDroppedFiles(false);
            this.SettingsLabelOne.Foreground = System.Windows.Media.Brushes.Black;
            this.SettingsLabelTwo.Foreground = System.Windows.Media.Brushes.Black;
            this.NameFilterBox.IsEnabled = true;
            this.SettingsLabelFour.Foreground = System.Windows.Media.Brushes.Black;
            this.SettingsTextBoxTwo.Foreground = System.Windows.Media.Brushes.Black;
            this.LocationCombo.IsEnabled = true;
            this.SettingsLabelFive.Foreground = System.Windows.Media.Brushes.Black;
            this.SettingsBrowseButton.IsEnabled = true;
            this.SettingsLabelSix.Foreground = System.Windows.Media.Brushes.Black;
            this.SettingsLabelSix.Visibility = System.Windows.Visibility.Visible;
            this.IncludeSubfoldersCheck.Visibility = System.Windows.Visibility.Visible;
            this.IncludeSubfoldersCheck.IsChecked = false;
            this.IncludeSubfoldersCheck.IsEnabled = true;
            this.CancelButton.IsEnabled = true;
            this.CancelButton.Foreground = System.Windows.Media.Brushes.Black;
            this.NextButton.IsEnabled = false;
            this.NextButton.Foreground = System.Windows.Media.Brushes.Gray;
        }
        /// <summary>
        /// Outlines a failed field with a red border. MarkValid restores a border colour parsed
        /// from a StringTable string by BrushConverter, with a thickness of 1 on every side.
        /// </summary>
        private void MarkInvalid(System.Windows.Controls.Control control) {
            control.BorderBrush = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red);
        }
        private void MarkValid(System.Windows.Controls.Control control) {
            System.Windows.Media.BrushConverter converter = new System.Windows.Media.BrushConverter();
            System.Windows.Media.Brush brush = (System.Windows.Media.Brush)converter.ConvertFrom(StringTable.mn(1410806081));
            control.BorderBrush = brush;
            control.BorderThickness = new System.Windows.Thickness(1, 1, 1, 1);
        }
        private void OnResetClicked(object sender, System.Windows.RoutedEventArgs e) {
            this.BottomBorder.BorderThickness = new System.Windows.Thickness(1, 1, 1, 1);
            // EnableActionButtons runs after this and sets NextButton.IsEnabled back to false, so
            // the button ends disabled.
            this.NextButton.IsEnabled = true;
            this.EnableActionButtons();
            this.ResetInputState();
        }
        /// <summary>
        /// The save steps run in a fixed order. SaveFormValues fills ItemCache and CurrentCategory,
        /// which SaveRecord, ShowSummary and RunSearch then read. DeleteSelectedRow removes the
        /// saved item using the list selection still in place. Nothing is saved or removed when
        /// validation fails.
        /// </summary>
        private void OnSubmitClicked(object sender, System.Windows.RoutedEventArgs e) {
            if (this.ValidateForm() == true) {
                this.SaveFormValues();
                this.SaveRecord();
                this.DeleteSelectedRow();
                this.ShowSummary();
                this.RunSearch(AppSettings.CurrentCategory());
            }
        }
        /// <summary>
        /// A name passes when it has 1 to 25 characters, so 25 characters pass and 26 fail; only an
        /// empty name gets the red border. The option passes only when the radio returned by
        /// FindRadioInGroup is checked.
        /// </summary>
        private bool ValidateForm() {
            bool isValid = false;
            bool hasName = false;
            bool hasOption = false;
            hasName = this.ExpanderTextBoxTwo.Text.Length > 0 && this.ExpanderTextBoxTwo.Text.Length < 26;
            if (this.ExpanderTextBoxTwo.Text.Length == 0) {
                this.MarkInvalid(this.ExpanderTextBoxTwo);
                this.ExpanderLabelThree.Foreground = System.Windows.Media.Brushes.Red;
                this.ExpanderLabelThree.Content = StringTable.mn(1410806129);
            }
            // The six panels are searched in order, and the search stops at the first panel that
            // yields a matching radio. Only that one radio's IsChecked is tested.
            System.Windows.Controls.RadioButton radio = null;
            radio = this.FindRadioInGroup(this.OptionPanelOne.Children, StringTable.mn(1410806030));
            if (radio == null) {
                radio = this.FindRadioInGroup(this.OptionPanelTwo.Children, StringTable.mn(1410806030));
            }
            if (radio == null) {
                radio = this.FindRadioInGroup(this.OptionPanelThree.Children, StringTable.mn(1410806030));
            }
            if (radio == null) {
                radio = this.FindRadioInGroup(this.OptionPanelFour.Children, StringTable.mn(1410806030));
            }
            if (radio == null) {
                radio = this.FindRadioInGroup(this.OptionPanelFive.Children, StringTable.mn(1410806030));
            }
            if (radio == null) {
                radio = this.FindRadioInGroup(this.OptionPanelSix.Children, StringTable.mn(1410806030));
            }
            // When no panel yields a radio, hasOption stays false and the form fails.
            if (radio != null) {
                if (radio.IsChecked == true) {
                    hasOption = true;
                    this.ExpanderLabelThree.Foreground = System.Windows.Media.Brushes.Black;
                    this.ExpanderLabelThree.Content = StringTable.mn(1410806075);
                }
            }
            // The messages overwrite each other in order. Any failure replaces the confirmation
            // set above. A valid name with no option then replaces the general failure message
            // with the second StringTable message.
            if (hasName == false || hasOption == false) {
                this.ExpanderScrollViewer.ScrollToTop();
                this.ExpanderLabelThree.Foreground = System.Windows.Media.Brushes.Red;
                this.ExpanderLabelThree.Content = StringTable.mn(1410806208);
            }
            if (hasName == true && hasOption == false) {
                this.ExpanderScrollViewer.ScrollToTop();
                this.ExpanderLabelThree.Foreground = System.Windows.Media.Brushes.Red;
                this.ExpanderLabelThree.Content = StringTable.mn(1410806166);
            }
            isValid = hasName == true && hasOption == true;
            return isValid;
        }
        /// <summary>
        /// OfType skips children that are not RadioButton. The first radio that
        /// BorderTag.MatchesGroup accepts for groupName is returned, or null when none is accepted.
        /// </summary>
        private System.Windows.Controls.RadioButton FindRadioInGroup(System.Windows.Controls.UIElementCollection children, string groupName) {
            Window1.BorderTag filter = new Window1.BorderTag();
            filter.Label = groupName;
            return System.Linq.Enumerable.FirstOrDefault<System.Windows.Controls.RadioButton>(System.Linq.Enumerable.OfType<System.Windows.Controls.RadioButton>(children), new System.Func<System.Windows.Controls.RadioButton, bool>(filter.MatchesGroup));
        }
        /// <summary>
        /// The id comes from DataTableHelpers.GetNextId on CatalogueTable, and every other column
        /// comes from ItemCache or AppSettings.CurrentCategory, so SaveFormValues must run first.
        /// It also sets LaunchCount to 0 for the new row.
        /// </summary>
        private void SaveRecord() {
            ItemCache.EntryPath();
            int nextId = DataTableHelpers.GetNextId(this.CatalogueTable);
            System.Data.DataRow row = this.CatalogueTable.NewRow();
            if (this.CatalogueTable.Columns.Count > 0) {
                row[StringTable.mn(1410803918)] = nextId;
                row[StringTable.mn(1410803909)] = ItemCache.EntryName();
                row[StringTable.mn(1410803958)] = ItemCache.EntryGroup();
                row[StringTable.mn(1410803942)] = AppSettings.CurrentCategory();
                row[StringTable.mn(1410805203)] = ItemCache.EntryPath();
                row[StringTable.mn(1410805137)] = ItemCache.EntryVersion();
                row[StringTable.mn(1410805184)] = ItemCache.EntryDescription();
                row[StringTable.mn(1410803859)] = ItemCache.EntryMode();
                row[StringTable.mn(1410805538)] = ItemCache.LaunchCount();
                this.CatalogueTable.Rows.Add(row);
            } else {
                this.BuildResultSchema();
                row[StringTable.mn(1410803918)] = nextId;
                row[StringTable.mn(1410803909)] = ItemCache.EntryName();
                row[StringTable.mn(1410803958)] = ItemCache.EntryGroup();
                row[StringTable.mn(1410803942)] = AppSettings.CurrentCategory();
                row[StringTable.mn(1410805203)] = ItemCache.EntryPath();
                row[StringTable.mn(1410805137)] = ItemCache.EntryVersion();
                row[StringTable.mn(1410805184)] = ItemCache.EntryDescription();
                row[StringTable.mn(1410803859)] = ItemCache.EntryMode();
                row[StringTable.mn(1410805538)] = ItemCache.LaunchCount();
                this.CatalogueTable.Rows.Add(row);
            }
            // DataTable.WriteXml needs a table name, so the name is set first. The whole table,
            // earlier rows included, is then written to the StringTable file name on every save.
            this.CatalogueTable.TableName = StringTable.mn(1410804562);
            this.CatalogueTable.WriteXml(StringTable.mn(1410805153));
            this.ExpanderScrollViewer.ScrollToTop();
        }
        /// <summary>
        /// Removes the just-saved item from whichever pending view DropImport selects. ToTable
        /// copies the view in its current sort order, so ExpanderListOne.SelectedIndex points at
        /// the same row in the copy. AcceptChanges then drops the deleted row from the copy for
        /// good.
        /// </summary>
        private void DeleteSelectedRow() {
            System.Data.DataTable table = new System.Data.DataTable();
            System.Data.DataView view = new System.Data.DataView();
            int selectedIndex = this.ExpanderListOne.SelectedIndex;
            try {
                if (AppSettings.DropImport() == false) {
                    table = this.FoundItemsView.ToTable();
                    if (table.Rows.Count > 0) {
                        table.Rows[selectedIndex].Delete();
                        table.AcceptChanges();
                    }
                    view = new System.Data.DataView(table);
                    this.FoundItemsView = view;
                } else {
                    table = this.DroppedItemsView.ToTable();
                    if (table.Rows.Count > 0) {
                        table.Rows[selectedIndex].Delete();
                        table.AcceptChanges();
                    }
                    view = new System.Data.DataView(table);
                    this.DroppedItemsView = view;
                }
                // Once the last item is gone, DropImport is cleared so later deletions use
                // FoundItemsView again. With three rows and index 1 selected, two rows remain and
                // the scroll bar stays visible.
                if (view.Count == 0) {
                    AppSettings.DropImport(false);
                    this.ExpanderListOne.ItemsSource = null;
                } else {
                    this.ExpanderListOne.ItemsSource = view;
                }
                if (view.Count == 1) {
                    this.ExpanderListOne.SetValue(System.Windows.Controls.ScrollViewer.HorizontalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Hidden);
                }
                if (view.Count > 1) {
                    this.ExpanderListOne.SetValue(System.Windows.Controls.ScrollViewer.HorizontalScrollBarVisibilityProperty, System.Windows.Controls.ScrollBarVisibility.Visible);
                }
            } catch (System.Exception) {
                // With no selection, SelectedIndex is -1 and Rows[-1] throws on a non-empty table.
                // The catch then leaves the list empty.
                this.ExpanderListOne.ItemsSource = null;
            }
        }
        /// <summary>
        /// Enables the two tabs whose Name matches one of the two StringTable names, then selects
        /// the tab at index 1. The index counter follows the foreach position, so Items[index] is
        /// the current tab. An item in Items that is not a TabItem makes the foreach cast throw.
        /// </summary>
        private void EnableResultTabs() {
            int index = 0;
            foreach (System.Windows.Controls.TabItem tab in this.MainTabControl.Items) {
                if (tab.Name == StringTable.mn(1410806198) || tab.Name == StringTable.mn(1410806186)) {
                    ((System.Windows.Controls.TabItem)this.MainTabControl.Items[index]).Foreground = System.Windows.Media.Brushes.Black;
                    ((System.Windows.Controls.TabItem)this.MainTabControl.Items[index]).IsEnabled = true;
                }
                index = index + 1;
            }
            this.MainTabControl.SelectedIndex = 1;
        }
        /// <summary>
        /// Grays and disables the same two tabs and selects the tab at index 2.
        /// </summary>
        private void DisableResultTabs() {
            int index = 0;
            foreach (System.Windows.Controls.TabItem tab in this.MainTabControl.Items) {
                if (tab.Name == StringTable.mn(1410806198) || tab.Name == StringTable.mn(1410806186)) {
                    ((System.Windows.Controls.TabItem)this.MainTabControl.Items[index]).Foreground = System.Windows.Media.Brushes.Gray;
                    ((System.Windows.Controls.TabItem)this.MainTabControl.Items[index]).IsEnabled = false;
                }
                index = index + 1;
            }
            this.MainTabControl.SelectedIndex = 2;
        }
        /// <summary>
        /// Setting each TextBlock's Text to empty also clears its Inlines. This keeps the summary
        /// lines from piling up across saves before the bold values from ItemCache and
        /// CurrentCategory are appended.
        /// </summary>
        private void ShowSummary() {
            string state = string.Empty;
            // EntryMode 0 picks one status string for the fourth line and any other value picks
            // the other. SaveFormValues stores either 0 or 1.
            if (ItemCache.EntryMode() == 0) {
                state = StringTable.mn(1410806366);
            } else {
                state = StringTable.mn(1410806349);
            }
            this.ExpanderPopupTextOne.Text = string.Empty;
            this.ExpanderPopupTextTwo.Text = string.Empty;
            this.ExpanderPopupTextThree.Text = string.Empty;
            this.ExpanderPopupTextFour.Text = string.Empty;
            this.ExpanderPopupTextOne.TextWrapping = System.Windows.TextWrapping.NoWrap;
            this.ExpanderPopupTextOne.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(ItemCache.EntryName())));
            this.ExpanderPopupTextOne.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410806392)));
            this.ExpanderPopupTextTwo.TextWrapping = System.Windows.TextWrapping.NoWrap;
            this.ExpanderPopupTextTwo.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410806288)));
            this.ExpanderPopupTextTwo.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(ItemCache.EntryGroup())));
            this.ExpanderPopupTextThree.TextWrapping = System.Windows.TextWrapping.NoWrap;
            this.ExpanderPopupTextThree.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410806331)));
            this.ExpanderPopupTextThree.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(AppSettings.CurrentCategory())));
            this.ExpanderPopupTextFour.TextWrapping = System.Windows.TextWrapping.NoWrap;
            this.ExpanderPopupTextFour.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(ItemCache.EntryName())));
            this.ExpanderPopupTextFour.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410806311)));
            this.ExpanderPopupTextFour.Inlines.Add(new System.Windows.Documents.Bold(new System.Windows.Documents.Run(state)));
            this.ExpanderPopupTextFour.Inlines.Add(new System.Windows.Documents.Run(StringTable.mn(1410806490)));
            // The popup gets a fixed size of 370 by 130, and the window behind it is half-dimmed
            // through DimmerBorder.
            this.ExpanderPopupBorder.Height = 130;
            this.ExpanderPopupBorder.Width = 370;
            this.ExpanderPopup.IsOpen = true;
            this.DimmerBorder.Opacity = 0.5D;
            // After a shortcut drop, the shortcut file is moved or deleted once the popup is open,
            // as chosen by the fourth-tab radios.
            if (PageRanges.ShortcutDropped() == true) {
                this.ApplyFileActions();
            }
        }
        /// <summary>
        /// Copies the form into ItemCache and AppSettings. An empty version gets a default
        /// StringTable value, and one StringTable substring in the version is replaced by another.
        /// </summary>
        private void SaveFormValues() {
            ItemCache.EntryName(this.ExpanderTextBoxTwo.Text);
            if (this.ExpanderTextBoxThree.Text != string.Empty) {
                ItemCache.EntryVersion(this.ExpanderTextBoxThree.Text);
            } else {
                ItemCache.EntryVersion(StringTable.mn(1410806526));
            }
            if (ItemCache.EntryVersion().Contains(StringTable.mn(1410806512))) {
                ItemCache.EntryVersion(ItemCache.EntryVersion().Replace(StringTable.mn(1410806512), StringTable.mn(1410806504)));
            }
            ItemCache.EntryDescription(this.ExpanderTextBoxFour.Text);
            // The category radios come in six sets of three. Each checked radio sets
            // CurrentCategory, and any checked radio in a set also sets EntryGroup for that set.
            // If several radios are checked, the later assignment wins; if none is checked,
            // neither value is assigned here.
            if (this.OptionRadioOne.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802779));
            }
            if (this.OptionRadioTwo.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802767));
            }
            if (this.OptionRadioThree.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802755));
            }
            if (this.OptionRadioOne.IsChecked == true || this.OptionRadioTwo.IsChecked == true || this.OptionRadioThree.IsChecked == true) {
                ItemCache.EntryGroup(StringTable.mn(1410803721));
            }
            if (this.OptionRadioSix.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802785));
            }
            if (this.OptionRadioFour.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802807));
            }
            if (this.OptionRadioFive.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802796));
            }
            if (this.OptionRadioSix.IsChecked == true || this.OptionRadioFour.IsChecked == true || this.OptionRadioFive.IsChecked == true) {
                ItemCache.EntryGroup(StringTable.mn(1410802785));
            }
            if (this.OptionRadioNine.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802746));
            }
            if (this.OptionRadioSeven.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802706));
            }
            if (this.OptionRadioEight.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802694));
            }
            if (this.OptionRadioNine.IsChecked == true || this.OptionRadioSeven.IsChecked == true || this.OptionRadioEight.IsChecked == true) {
                ItemCache.EntryGroup(StringTable.mn(1410802746));
            }
            if (this.OptionRadioTwelve.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802893));
            }
            if (this.OptionRadioTen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802735));
            }
            if (this.OptionRadioEleven.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802910));
            }
            if (this.OptionRadioTwelve.IsChecked == true || this.OptionRadioTen.IsChecked == true || this.OptionRadioEleven.IsChecked == true) {
                ItemCache.EntryGroup(StringTable.mn(1410802893));
            }
            if (this.OptionRadioFifteen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802912));
            }
            if (this.OptionRadioThirteen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802942));
            }
            if (this.OptionRadioFourteen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802926));
            }
            if (this.OptionRadioFifteen.IsChecked == true || this.OptionRadioThirteen.IsChecked == true || this.OptionRadioFourteen.IsChecked == true) {
                ItemCache.EntryGroup(StringTable.mn(1410803033));
            }
            if (this.OptionRadioSixteen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802833));
            }
            if (this.OptionRadioSeventeen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802822));
            }
            if (this.OptionRadioEighteen.IsChecked == true) {
                AppSettings.CurrentCategory(StringTable.mn(1410802871));
            }
            if (this.OptionRadioSixteen.IsChecked == true || this.OptionRadioSeventeen.IsChecked == true || this.OptionRadioEighteen.IsChecked == true) {
                ItemCache.EntryGroup(StringTable.mn(1410802871));
            }
            // A new entry starts with a launch count of zero; the group value just set stays.
            ItemCache.LaunchCount(0);
            // The expander radio chooses 0 or 1 for EntryMode.
            if (this.ExpanderRadioOne.IsChecked == true) {
                ItemCache.EntryMode(0);
                return;
            }
            ItemCache.EntryMode(1);
        }
        /// <summary>
        /// Uses the shortcut path and link name cached during the shortcut drop, with a target made
        /// of a StringTable prefix plus the link name. FourthTabRadioFive moves the shortcut there
        /// and FourthTabRadioSix deletes it. Errors are swallowed, so a failed move or delete
        /// leaves the file in place without notice.
        /// </summary>
        private void ApplyFileActions() {
            string sourcePath = ItemCache.ShortcutPath();
            string targetPath = StringTable.mn(1410806496) + ItemCache.LinkName();
            if (this.FourthTabRadioFive.IsChecked == true && System.IO.File.Exists(sourcePath)) {
                // File.Move is used only when nothing exists at the target yet.
                if (System.IO.File.Exists(targetPath) == false) {
                    try {
                        System.IO.File.Move(ItemCache.ShortcutPath(), StringTable.mn(1410806496) + ItemCache.LinkName());
                    } catch (System.Exception) {
                    }
                } else {
                    // File.Move throws when the destination already exists, so the shortcut is
                    // copied over the existing target, which stays when the copy fails, and then
                    // removed.
                    try {
                        System.IO.File.Copy(ItemCache.ShortcutPath(), StringTable.mn(1410806496) + ItemCache.LinkName(), true);
                        System.IO.File.Delete(ItemCache.ShortcutPath());
                    } catch (System.Exception) {
                    }
                }
            }
            // After a successful move the source no longer exists, so with both radios checked
            // this delete is skipped.
            if (this.FourthTabRadioSix.IsChecked == true && System.IO.File.Exists(ItemCache.ShortcutPath())) {
                try {
                    System.IO.File.Delete(ItemCache.ShortcutPath());
                } catch (System.Exception) {
                }
            }
        }
        /// <summary>
        /// Starts a new entry by re-enabling the icons, buttons and tabs and clearing the cached
        /// entry. It also resets all three PageRanges flags so a later ShowSummary does not act on
        /// an earlier shortcut drop, then restores the settings inputs.
        /// </summary>
        private void OnNewClicked(object sender, System.Windows.RoutedEventArgs e) {
            AppSettings.DropImport(false);
            this.IconImageOne.IsEnabled = true;
            this.IconImageTwo.IsEnabled = true;
            this.IconImageThree.IsEnabled = true;
            this.IconImageFour.IsEnabled = true;
            this.IconImageFive.IsEnabled = true;
            this.IconImageSix.IsEnabled = true;
            this.EighthButtonOne.Visibility = System.Windows.Visibility.Visible;
            this.EighthButtonTwo.Visibility = System.Windows.Visibility.Visible;
            this.EnableTabs();
            this.ExpanderBorderOne.Visibility = System.Windows.Visibility.Hidden;
            this.ExpanderScrollViewer.ScrollToTop();
            this.ExpanderListOne.ItemsSource = null;
            this.SecondTabBorder.Visibility = System.Windows.Visibility.Visible;
            this.BottomBorder.BorderThickness = new System.Windows.Thickness(1, 1, 1, 1);
            this.ExpanderTextBoxOne.Text = string.Empty;
            ItemCache.ClearEntry();
            PageRanges.ProgramDropped(false);
            PageRanges.TextDropped(false);
            PageRanges.ShortcutDropped(false);
            this.EnableActionButtons();
            this.ResetInputState();
        }
        /// <summary>
        /// Requests cancellation from FileWorker and sets SearchCancelled, then resets the scan
        /// controls and inputs right after the request.
        /// </summary>
        private void OnCancelClicked(object sender, System.Windows.RoutedEventArgs e) {
            this.FileWorker.CancelAsync();
            this.SearchCancelled = true;
            this.ScanPauseButton.IsEnabled = false;
            this.NextButton.IsEnabled = false;
            this.NextButton.Foreground = System.Windows.Media.Brushes.Gray;
            this.IncludeSubfoldersCheck.IsChecked = false;
            this.ScanProgressBar.IsIndeterminate = false;
            this.ScanProgressBar.Visibility = System.Windows.Visibility.Collapsed;
            this.ResetInputState();
        }
    }}
