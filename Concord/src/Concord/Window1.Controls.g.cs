#pragma warning disable 1591

namespace Concord {
    
    
    /// <summary>
    /// Window1
    /// </summary>
    public sealed partial class Window1 : System.Windows.Window, System.Windows.Markup.IComponentConnector, System.Windows.Markup.IStyleConnector {
        
        internal System.Windows.Controls.Border DimmerBorder;
        
        internal System.Windows.Controls.Canvas RootCanvas;
        
        internal System.Windows.Controls.StackPanel HeaderPanel;
        
        internal System.Windows.Controls.ListBox ResultsList;
        
        internal System.Windows.Controls.StackPanel FooterPanel;
        
        internal System.Windows.Controls.Border StatusBorder;
        
        internal System.Windows.Controls.TextBox SearchBox;
        
        internal System.Windows.Controls.Label StatusLabel;
        
        internal System.Windows.Controls.CheckBox PinCheckBox;
        
        internal System.Windows.Controls.Primitives.Popup ToolTipPopup;
        
        internal System.Windows.Controls.Border DetailsBorder;
        
        internal System.Windows.Controls.StackPanel DetailsPanel;
        
        internal System.Windows.Controls.TextBlock DetailsTitleText;
        
        internal System.Windows.Controls.TextBlock DetailsBodyText;
        
        internal System.Windows.Controls.Label DetailsLabel;
        
        internal System.Windows.Controls.Button DetailsCloseButton;
        
        internal System.Windows.Controls.Button DetailsOpenButton;
        
        internal System.Windows.Controls.Primitives.Popup ContextPopup;
        
        internal System.Windows.Controls.Border ContextBorder;
        
        internal System.Windows.Controls.StackPanel ContextPanel;
        
        internal System.Windows.Controls.TextBlock ContextTitleText;
        
        internal System.Windows.Controls.TextBlock ContextSubtitleText;
        
        internal System.Windows.Controls.TextBlock ContextInfoText;
        
        internal System.Windows.Controls.Button ContextButton;
        
        internal System.Windows.Controls.Border ImageBorderLeft;
        
        internal System.Windows.Controls.Border ImageBorderRight;
        
        internal System.Windows.Controls.TextBlock ImageCaptionText;
        
        internal System.Windows.Controls.Border HeaderBorder;
        
        internal System.Windows.Controls.Border FooterBorder;
        
        internal System.Windows.Controls.Image IconImageOne;
        
        internal System.Windows.Controls.Image IconImageTwo;
        
        internal System.Windows.Controls.Image IconImageThree;
        
        internal System.Windows.Controls.Image IconImageFour;
        
        internal System.Windows.Controls.Image IconImageFive;
        
        internal System.Windows.Controls.Image IconImageSix;
        
        internal System.Windows.Controls.Image IconImageSeven;
        
        internal System.Windows.Controls.Image IconImageEight;
        
        internal System.Windows.Controls.Image IconImageNine;
        
        internal System.Windows.Controls.Image IconImageTen;
        
        internal System.Windows.Controls.Image IconImageEleven;
        
        internal System.Windows.Controls.Image IconImageTwelve;
        
        internal System.Windows.Controls.StackPanel ActionPanelOne;
        
        internal System.Windows.Controls.Button ActionButtonOne;
        
        internal System.Windows.Controls.Button ActionButtonTwo;
        
        internal System.Windows.Controls.Button ActionButtonThree;
        
        internal System.Windows.Controls.StackPanel ActionPanelTwo;
        
        internal System.Windows.Controls.Button ActionButtonFour;
        
        internal System.Windows.Controls.Button ActionButtonFive;
        
        internal System.Windows.Controls.Button ActionButtonSix;
        
        internal System.Windows.Controls.StackPanel ActionPanelThree;
        
        internal System.Windows.Controls.Button ActionButtonSeven;
        
        internal System.Windows.Controls.Button ActionButtonEight;
        
        internal System.Windows.Controls.Button ActionButtonNine;
        
        internal System.Windows.Controls.StackPanel ActionPanelFour;
        
        internal System.Windows.Controls.Button ActionButtonTen;
        
        internal System.Windows.Controls.Button ActionButtonEleven;
        
        internal System.Windows.Controls.Button ActionButtonTwelve;
        
        internal System.Windows.Controls.StackPanel ActionPanelFive;
        
        internal System.Windows.Controls.Button ActionButtonThirteen;
        
        internal System.Windows.Controls.Button ActionButtonFourteen;
        
        internal System.Windows.Controls.Button ActionButtonFifteen;
        
        internal System.Windows.Controls.StackPanel ActionPanelSix;
        
        internal System.Windows.Controls.Button ActionButtonSixteen;
        
        internal System.Windows.Controls.Button ActionButtonSeventeen;
        
        internal System.Windows.Controls.Button ActionButtonEighteen;
        
        internal System.Windows.Controls.TabControl MainTabControl;
        
        internal System.Windows.Controls.TabItem MainTabItem;
        
        internal System.Windows.Controls.Border MainTabBorder;
        
        internal System.Windows.Controls.Button MainTabButtonOne;
        
        internal System.Windows.Controls.Button MainTabButtonTwo;
        
        internal System.Windows.Controls.Button MainTabButtonThree;
        
        internal System.Windows.Controls.RadioButton SortByNameRadio;
        
        internal System.Windows.Controls.RadioButton SortByDateRadio;
        
        internal System.Windows.Controls.RadioButton SortBySizeRadio;
        
        internal System.Windows.Controls.Image PreviewImage;
        
        internal System.Windows.Controls.Primitives.Popup PreviewPopup;
        
        internal System.Windows.Controls.Border PreviewBorder;
        
        internal System.Windows.Controls.TextBlock PreviewTitleText;
        
        internal System.Windows.Controls.TextBlock PreviewPathText;
        
        internal System.Windows.Controls.TextBlock PreviewSizeText;
        
        internal System.Windows.Controls.TextBlock PreviewDateText;
        
        internal System.Windows.Controls.TextBlock PreviewTypeText;
        
        internal System.Windows.Controls.TextBox PreviewNotesTextBox;
        
        internal System.Windows.Controls.TextBlock PreviewCountText;
        
        internal System.Windows.Controls.Button PreviewButton;
        
        internal System.Windows.Controls.Primitives.Popup RenamePopup;
        
        internal System.Windows.Controls.Border RenameBorder;
        
        internal System.Windows.Controls.TextBox RenameNewNameTextBox;
        
        internal System.Windows.Controls.TextBox RenameOldNameTextBox;
        
        internal System.Windows.Controls.Label RenameLabel;
        
        internal System.Windows.Controls.Button RenameOkButton;
        
        internal System.Windows.Controls.Button RenameCancelButton;
        
        internal System.Windows.Controls.Primitives.Popup DeletePopup;
        
        internal System.Windows.Controls.Border DeleteBorder;
        
        internal System.Windows.Controls.StackPanel DeletePanel;
        
        internal System.Windows.Controls.TextBlock DeleteMessageText;
        
        internal System.Windows.Controls.Button DeleteConfirmButton;
        
        internal System.Windows.Controls.Button DeleteCancelButton;
        
        internal System.Windows.Controls.ListBox DriveList;
        
        internal System.Windows.Controls.ListBox FileListTwo;
        
        internal System.Windows.Controls.TabItem SecondTabItem;
        
        internal System.Windows.Controls.Border SecondTabBorder;
        
        internal System.Windows.Controls.Grid SettingsGrid;
        
        internal System.Windows.Controls.Label SettingsLabelOne;
        
        internal System.Windows.Controls.Label SettingsLabelTwo;
        
        internal System.Windows.Controls.TextBox NameFilterBox;
        
        internal System.Windows.Controls.Label SettingsLabelThree;
        
        internal System.Windows.Controls.Label SettingsLabelFour;
        
        internal System.Windows.Controls.ComboBox LocationCombo;
        
        internal System.Windows.Controls.TextBox SettingsTextBoxTwo;
        
        internal System.Windows.Controls.Label SettingsLabelFive;
        
        internal System.Windows.Controls.Button SettingsBrowseButton;
        
        internal System.Windows.Controls.TextBox ErrorText;
        
        internal System.Windows.Controls.Label SettingsLabelSix;
        
        internal System.Windows.Controls.CheckBox IncludeSubfoldersCheck;
        
        internal System.Windows.Controls.ProgressBar ScanProgressBar;
        
        internal System.Windows.Controls.Label ScanLabelOne;
        
        internal System.Windows.Controls.Label DetailLabelOne;
        
        internal System.Windows.Controls.Label DetailLabelTwo;
        
        internal System.Windows.Controls.Border BottomBorder;
        
        internal System.Windows.Controls.ListBox ScanResultsList;
        
        internal System.Windows.Controls.Primitives.Popup ScanPopup;
        
        internal System.Windows.Controls.Border ScanPopupBorder;
        
        internal System.Windows.Controls.Label ScanPopupLabelOne;
        
        internal System.Windows.Controls.Label ScanPopupLabelTwo;
        
        internal System.Windows.Controls.Label ScanPopupLabelThree;
        
        internal System.Windows.Controls.Label ScanPopupLabelFour;
        
        internal System.Windows.Controls.TextBox ScanPopupTextBox;
        
        internal System.Windows.Controls.Label ScanPopupLabelFive;
        
        internal System.Windows.Controls.Button ScanStartButton;
        
        internal System.Windows.Controls.Button ScanStopButton;
        
        internal System.Windows.Controls.Button ScanPauseButton;
        
        internal System.Windows.Controls.Button CancelButton;
        
        internal System.Windows.Controls.Button NextButton;
        
        internal System.Windows.Controls.Button PreviousButton;
        
        internal System.Windows.Controls.Border ExpanderBorderOne;
        
        internal System.Windows.Controls.ScrollViewer ExpanderScrollViewer;
        
        internal System.Windows.Controls.ListBox ExpanderListOne;
        
        internal System.Windows.Controls.CheckBox IncludeSubfoldersCheckBox;
        
        internal System.Windows.Controls.TextBox ExpanderTextBoxOne;
        
        internal System.Windows.Controls.TextBox ExpanderTextBoxTwo;
        
        internal System.Windows.Controls.Label ExpanderLabelOne;
        
        internal System.Windows.Controls.TextBox ExpanderTextBoxThree;
        
        internal System.Windows.Controls.Label ExpanderLabelTwo;
        
        internal System.Windows.Controls.Label ExpanderLabelThree;
        
        internal System.Windows.Controls.Expander ExpanderOne;
        
        internal System.Windows.Controls.TextBlock ExpanderTextOne;
        
        internal System.Windows.Controls.Border OptionBorderOne;
        
        internal System.Windows.Controls.StackPanel OptionPanelOne;
        
        internal System.Windows.Controls.RadioButton OptionRadioOne;
        
        internal System.Windows.Controls.RadioButton OptionRadioTwo;
        
        internal System.Windows.Controls.RadioButton OptionRadioThree;
        
        internal System.Windows.Controls.Border OptionBorderTwo;
        
        internal System.Windows.Controls.StackPanel OptionPanelTwo;
        
        internal System.Windows.Controls.RadioButton OptionRadioFour;
        
        internal System.Windows.Controls.RadioButton OptionRadioFive;
        
        internal System.Windows.Controls.RadioButton OptionRadioSix;
        
        internal System.Windows.Controls.Border OptionBorderThree;
        
        internal System.Windows.Controls.StackPanel OptionPanelThree;
        
        internal System.Windows.Controls.RadioButton OptionRadioSeven;
        
        internal System.Windows.Controls.RadioButton OptionRadioEight;
        
        internal System.Windows.Controls.RadioButton OptionRadioNine;
        
        internal System.Windows.Controls.Border OptionBorderFour;
        
        internal System.Windows.Controls.StackPanel OptionPanelFour;
        
        internal System.Windows.Controls.RadioButton OptionRadioTen;
        
        internal System.Windows.Controls.RadioButton OptionRadioEleven;
        
        internal System.Windows.Controls.RadioButton OptionRadioTwelve;
        
        internal System.Windows.Controls.Border OptionBorderFive;
        
        internal System.Windows.Controls.StackPanel OptionPanelFive;
        
        internal System.Windows.Controls.RadioButton OptionRadioThirteen;
        
        internal System.Windows.Controls.RadioButton OptionRadioFourteen;
        
        internal System.Windows.Controls.RadioButton OptionRadioFifteen;
        
        internal System.Windows.Controls.Border OptionBorderSix;
        
        internal System.Windows.Controls.StackPanel OptionPanelSix;
        
        internal System.Windows.Controls.RadioButton OptionRadioSixteen;
        
        internal System.Windows.Controls.RadioButton OptionRadioSeventeen;
        
        internal System.Windows.Controls.RadioButton OptionRadioEighteen;
        
        internal System.Windows.Controls.Expander ExpanderTwo;
        
        internal System.Windows.Controls.TextBlock ExpanderTextTwo;
        
        internal System.Windows.Controls.RadioButton ExpanderRadioOne;
        
        internal System.Windows.Controls.RadioButton ExpanderRadioTwo;
        
        internal System.Windows.Controls.Expander ExpanderThree;
        
        internal System.Windows.Controls.TextBlock ExpanderTextThree;
        
        internal System.Windows.Controls.TextBox ExpanderTextBoxFour;
        
        internal System.Windows.Controls.Button ExpanderButtonOne;
        
        internal System.Windows.Controls.Button ExpanderButtonTwo;
        
        internal System.Windows.Controls.Primitives.Popup ExpanderPopup;
        
        internal System.Windows.Controls.Border ExpanderPopupBorder;
        
        internal System.Windows.Controls.StackPanel ExpanderPopupPanel;
        
        internal System.Windows.Controls.TextBlock ExpanderPopupTextOne;
        
        internal System.Windows.Controls.TextBlock ExpanderPopupTextTwo;
        
        internal System.Windows.Controls.TextBlock ExpanderPopupTextThree;
        
        internal System.Windows.Controls.TextBlock ExpanderPopupTextFour;
        
        internal System.Windows.Controls.Button ExpanderPopupButton;
        
        internal System.Windows.Controls.TabItem ThirdTabItem;
        
        internal System.Windows.Controls.Border ThirdTabBorder;
        
        internal System.Windows.Controls.ScrollViewer ThirdTabScrollViewer;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderOne;
        
        internal System.Windows.Controls.Border ThirdTabBorderOne;
        
        internal System.Windows.Controls.ListBox ThirdTabListOne;
        
        internal System.Windows.Controls.Button ThirdTabButtonOne;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderTwo;
        
        internal System.Windows.Controls.Border ThirdTabBorderTwo;
        
        internal System.Windows.Controls.ListBox ThirdTabListTwo;
        
        internal System.Windows.Controls.Button ThirdTabButtonTwo;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderThree;
        
        internal System.Windows.Controls.Border ThirdTabBorderThree;
        
        internal System.Windows.Controls.ListBox ThirdTabListThree;
        
        internal System.Windows.Controls.Button ThirdTabButtonThree;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderFour;
        
        internal System.Windows.Controls.Border ThirdTabBorderFour;
        
        internal System.Windows.Controls.ListBox ThirdTabListFour;
        
        internal System.Windows.Controls.Button ThirdTabButtonFour;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderFive;
        
        internal System.Windows.Controls.Border ThirdTabBorderFive;
        
        internal System.Windows.Controls.ListBox ThirdTabListFive;
        
        internal System.Windows.Controls.Button ThirdTabButtonFive;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderSix;
        
        internal System.Windows.Controls.Border ThirdTabBorderSix;
        
        internal System.Windows.Controls.ListBox ThirdTabListSix;
        
        internal System.Windows.Controls.Button ThirdTabButtonSix;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderSeven;
        
        internal System.Windows.Controls.Border ThirdTabBorderSeven;
        
        internal System.Windows.Controls.ListBox ThirdTabListSeven;
        
        internal System.Windows.Controls.Button ThirdTabButtonSeven;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderEight;
        
        internal System.Windows.Controls.Border ThirdTabBorderEight;
        
        internal System.Windows.Controls.ListBox ThirdTabListEight;
        
        internal System.Windows.Controls.Button ThirdTabButtonEight;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderNine;
        
        internal System.Windows.Controls.Border ThirdTabBorderNine;
        
        internal System.Windows.Controls.ListBox ThirdTabListNine;
        
        internal System.Windows.Controls.Button ThirdTabButtonNine;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderTen;
        
        internal System.Windows.Controls.Border ThirdTabBorderTen;
        
        internal System.Windows.Controls.ListBox ThirdTabListTen;
        
        internal System.Windows.Controls.Button ThirdTabButtonTen;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderEleven;
        
        internal System.Windows.Controls.Border ThirdTabBorderEleven;
        
        internal System.Windows.Controls.ListBox ThirdTabListEleven;
        
        internal System.Windows.Controls.Button ThirdTabButtonEleven;
        
        internal System.Windows.Controls.Expander ThirdTabExpanderTwelve;
        
        internal System.Windows.Controls.Border ThirdTabBorderTwelve;
        
        internal System.Windows.Controls.ListBox ThirdTabListTwelve;
        
        internal System.Windows.Controls.Button ThirdTabButtonTwelve;
        
        internal System.Windows.Controls.TabItem FourthTabItem;
        
        internal System.Windows.Controls.Border FourthTabBorder;
        
        internal System.Windows.Controls.ScrollViewer FourthTabScrollViewer;
        
        internal System.Windows.Controls.Expander FourthTabExpander;
        
        internal System.Windows.Controls.Button FourthTabButton;
        
        internal System.Windows.Controls.CheckBox FourthTabCheckBoxOne;
        
        internal System.Windows.Controls.CheckBox FourthTabCheckBoxTwo;
        
        internal System.Windows.Controls.RadioButton CompactViewRadio;
        
        internal System.Windows.Controls.RadioButton FourthTabRadioTwo;
        
        internal System.Windows.Controls.RadioButton FourthTabRadioThree;
        
        internal System.Windows.Controls.CheckBox FourthTabCheckBoxThree;
        
        internal System.Windows.Controls.CheckBox FourthTabCheckBoxFour;
        
        internal System.Windows.Controls.RadioButton FourthTabRadioFour;
        
        internal System.Windows.Controls.RadioButton FourthTabRadioFive;
        
        internal System.Windows.Controls.RadioButton FourthTabRadioSix;
        
        internal System.Windows.Controls.Slider FirstSlider;
        
        internal System.Windows.Controls.Label FirstSliderLabel;
        
        internal System.Windows.Controls.Slider SecondSlider;
        
        internal System.Windows.Controls.Label SecondSliderLabel;
        
        internal System.Windows.Controls.Slider ThirdSlider;
        
        internal System.Windows.Controls.Label ThirdSliderLabel;
        
        internal System.Windows.Controls.CheckBox RecurseCheckBox;
        
        internal System.Windows.Controls.ComboBox SortComboBox;
        
        internal System.Windows.Controls.ComboBox FilterComboBox;
        
        internal System.Windows.Controls.Button FourthTabButtonTwo;
        
        internal System.Windows.Controls.Primitives.Popup FourthTabPopup;
        
        internal System.Windows.Controls.Border FourthTabPopupBorder;
        
        internal System.Windows.Controls.StackPanel FourthTabPopupPanel;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextOne;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextTwo;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextThree;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextFour;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextFive;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextSix;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextSeven;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextEight;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextNine;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextTen;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextEleven;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextTwelve;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextThirteen;
        
        internal System.Windows.Controls.TextBlock FourthTabPopupTextFourteen;
        
        internal System.Windows.Controls.Button FourthTabButtonThree;
        
        internal System.Windows.Controls.Expander FourthTabExpanderTwo;
        
        internal System.Windows.Controls.ComboBox FourthTabComboBox;
        
        internal System.Windows.Controls.Button FourthTabButtonFour;
        
        internal System.Windows.Controls.Button FourthTabButtonFive;
        
        internal System.Windows.Controls.Primitives.Popup FifthPopup;
        
        internal System.Windows.Controls.Border FifthPopupBorder;
        
        internal System.Windows.Controls.StackPanel FifthPopupPanel;
        
        internal System.Windows.Controls.TextBlock FifthPopupTextOne;
        
        internal System.Windows.Controls.TextBlock FifthPopupTextTwo;
        
        internal System.Windows.Controls.TextBlock FifthPopupTextThree;
        
        internal System.Windows.Controls.Button FifthPopupButton;
        
        internal System.Windows.Controls.Primitives.Popup SixthPopup;
        
        internal System.Windows.Controls.Border SixthPopupBorder;
        
        internal System.Windows.Controls.StackPanel SixthPopupPanel;
        
        internal System.Windows.Controls.TextBlock SixthPopupTextOne;
        
        internal System.Windows.Controls.TextBlock SixthPopupTextTwo;
        
        internal System.Windows.Controls.ListBox SixthPopupList;
        
        internal System.Windows.Controls.Button SixthPopupButton;
        
        internal System.Windows.Controls.Expander SixthPopupExpander;
        
        internal System.Windows.Controls.Expander SeventhExpander;
        
        internal System.Windows.Controls.TextBlock SeventhText;
        
        internal System.Windows.Controls.Label SeventhLabelOne;
        
        internal System.Windows.Controls.Label SeventhLabelTwo;
        
        internal System.Windows.Controls.Button SeventhButton;
        
        internal System.Windows.Controls.Primitives.Popup SeventhPopup;
        
        internal System.Windows.Controls.Border SeventhPopupBorder;
        
        internal System.Windows.Controls.StackPanel SeventhPopupPanel;
        
        internal System.Windows.Controls.TextBlock SeventhPopupText;
        
        internal System.Windows.Controls.Button SeventhPopupButton;
        
        internal System.Windows.Controls.Expander EighthExpander;
        
        internal System.Windows.Controls.TextBlock WindowTitleText;
        
        internal System.Windows.Controls.Button EighthButtonOne;
        
        internal System.Windows.Controls.Button EighthButtonTwo;
        
        private bool IsClosing;
        
        [System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
        void System.Windows.Markup.IComponentConnector.Connect(int connectionId, object target) {
            switch (connectionId)
            {
            case 1:
            ((Concord.Window1)(target)).MouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(this.OnTitleBarMouseDown);
            ((Concord.Window1)(target)).KeyDown += new System.Windows.Input.KeyEventHandler(this.OnHelpKeyPressed);
            ((Concord.Window1)(target)).Loaded += new System.Windows.RoutedEventHandler(this.OnConnectClick);
            return ;
            case 2:
            this.DimmerBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 3:
            this.RootCanvas = ((System.Windows.Controls.Canvas)(target));
            return ;
            case 4:
            this.HeaderPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 5:
            this.ResultsList = ((System.Windows.Controls.ListBox)(target));
            this.ResultsList.MouseUp += new System.Windows.Input.MouseButtonEventHandler(this.OpenSelectedItem);
            this.ResultsList.MouseEnter += new System.Windows.Input.MouseEventHandler(this.PreviewListItemMove);
            return ;
            case 6:
            this.FooterPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 7:
            this.StatusBorder = ((System.Windows.Controls.Border)(target));
            this.StatusBorder.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.ClearInputOnClick);
            return ;
            case 8:
            this.SearchBox = ((System.Windows.Controls.TextBox)(target));
            this.SearchBox.TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.OnSearchTextChanged);
            this.SearchBox.MouseDoubleClick += new System.Windows.Input.MouseButtonEventHandler(this.ClearInputOnMouseDown);
            return ;
            case 9:
            this.StatusLabel = ((System.Windows.Controls.Label)(target));
            this.StatusLabel.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.ClearInputOnClick);
            return ;
            case 10:
            this.PinCheckBox = ((System.Windows.Controls.CheckBox)(target));
            this.PinCheckBox.Checked += new System.Windows.RoutedEventHandler(this.FocusInputBox);
            this.PinCheckBox.Click += new System.Windows.RoutedEventHandler(this.ClearInputAndReset);
            return ;
            case 11:
            this.ToolTipPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 12:
            this.DetailsBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 13:
            this.DetailsPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 14:
            this.DetailsTitleText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 15:
            this.DetailsBodyText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 16:
            this.DetailsLabel = ((System.Windows.Controls.Label)(target));
            return ;
            case 17:
            this.DetailsCloseButton = ((System.Windows.Controls.Button)(target));
            this.DetailsCloseButton.Click += new System.Windows.RoutedEventHandler(this.OnLaunchProcessClick);
            return ;
            case 18:
            this.DetailsOpenButton = ((System.Windows.Controls.Button)(target));
            this.DetailsOpenButton.Click += new System.Windows.RoutedEventHandler(this.OnClosePopupClick);
            this.DetailsOpenButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.DetailsOpenButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 19:
            this.ContextPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 20:
            this.ContextBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 21:
            this.ContextPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 22:
            this.ContextTitleText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 23:
            this.ContextSubtitleText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 24:
            this.ContextInfoText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 25:
            this.ContextButton = ((System.Windows.Controls.Button)(target));
            this.ContextButton.Click += new System.Windows.RoutedEventHandler(this.CloseOverlayAndRestoreOpacity);
            this.ContextButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ContextButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 26:
            this.ImageBorderLeft = ((System.Windows.Controls.Border)(target));
            this.ImageBorderLeft.DragEnter += new System.Windows.DragEventHandler(this.OnFileDropped);
            return ;
            case 27:
            this.ImageBorderRight = ((System.Windows.Controls.Border)(target));
            this.ImageBorderRight.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnPanelEMouseEnter);
            this.ImageBorderRight.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnPanelEMouseLeave);
            this.ImageBorderRight.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnRefreshListClick);
            return ;
            case 28:
            this.ImageCaptionText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 29:
            this.HeaderBorder = ((System.Windows.Controls.Border)(target));
            this.HeaderBorder.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.StartItemDrag);
            this.HeaderBorder.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnPanelGMouseEnter);
            this.HeaderBorder.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnPanelGMouseLeave);
            return ;
            case 30:
            this.FooterBorder = ((System.Windows.Controls.Border)(target));
            this.FooterBorder.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnTitleBarMouseDown);
            this.FooterBorder.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnPanelHMouseEnter);
            this.FooterBorder.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnPanelHMouseLeave);
            return ;
            case 31:
            this.IconImageOne = ((System.Windows.Controls.Image)(target));
            this.IconImageOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryOneClick);
            this.IconImageOne.DragEnter += new System.Windows.DragEventHandler(this.OnDragOverFirstGroup);
            return ;
            case 32:
            this.IconImageTwo = ((System.Windows.Controls.Image)(target));
            this.IconImageTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryTwoClick);
            this.IconImageTwo.DragEnter += new System.Windows.DragEventHandler(this.OnDragOverSecondGroup);
            return ;
            case 33:
            this.IconImageThree = ((System.Windows.Controls.Image)(target));
            this.IconImageThree.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryThreeClick);
            this.IconImageThree.DragEnter += new System.Windows.DragEventHandler(this.OnDragOverThirdGroup);
            return ;
            case 34:
            this.IconImageFour = ((System.Windows.Controls.Image)(target));
            this.IconImageFour.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryFourClick);
            this.IconImageFour.DragEnter += new System.Windows.DragEventHandler(this.OnDragOverFourthGroup);
            return ;
            case 35:
            this.IconImageFive = ((System.Windows.Controls.Image)(target));
            this.IconImageFive.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryFiveClick);
            this.IconImageFive.DragEnter += new System.Windows.DragEventHandler(this.OnDragOverFifthGroup);
            return ;
            case 36:
            this.IconImageSix = ((System.Windows.Controls.Image)(target));
            this.IconImageSix.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategorySixClick);
            this.IconImageSix.DragEnter += new System.Windows.DragEventHandler(this.OnDragOverSixthGroup);
            return ;
            case 37:
            this.IconImageSeven = ((System.Windows.Controls.Image)(target));
            return ;
            case 38:
            this.IconImageEight = ((System.Windows.Controls.Image)(target));
            return ;
            case 39:
            this.IconImageNine = ((System.Windows.Controls.Image)(target));
            return ;
            case 40:
            this.IconImageTen = ((System.Windows.Controls.Image)(target));
            return ;
            case 41:
            this.IconImageEleven = ((System.Windows.Controls.Image)(target));
            return ;
            case 42:
            this.IconImageTwelve = ((System.Windows.Controls.Image)(target));
            return ;
            case 43:
            this.ActionPanelOne = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 44:
            this.ActionButtonOne = ((System.Windows.Controls.Button)(target));
            this.ActionButtonOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonOne.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 45:
            this.ActionButtonTwo = ((System.Windows.Controls.Button)(target));
            this.ActionButtonTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonTwo.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 46:
            this.ActionButtonThree = ((System.Windows.Controls.Button)(target));
            this.ActionButtonThree.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonThree.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 47:
            this.ActionPanelTwo = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 48:
            this.ActionButtonFour = ((System.Windows.Controls.Button)(target));
            this.ActionButtonFour.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonFour.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 49:
            this.ActionButtonFive = ((System.Windows.Controls.Button)(target));
            this.ActionButtonFive.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonFive.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 50:
            this.ActionButtonSix = ((System.Windows.Controls.Button)(target));
            this.ActionButtonSix.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonSix.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 51:
            this.ActionPanelThree = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 52:
            this.ActionButtonSeven = ((System.Windows.Controls.Button)(target));
            this.ActionButtonSeven.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonSeven.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 53:
            this.ActionButtonEight = ((System.Windows.Controls.Button)(target));
            this.ActionButtonEight.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonEight.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 54:
            this.ActionButtonNine = ((System.Windows.Controls.Button)(target));
            this.ActionButtonNine.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonNine.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 55:
            this.ActionPanelFour = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 56:
            this.ActionButtonTen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonTen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonTen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 57:
            this.ActionButtonEleven = ((System.Windows.Controls.Button)(target));
            this.ActionButtonEleven.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonEleven.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 58:
            this.ActionButtonTwelve = ((System.Windows.Controls.Button)(target));
            this.ActionButtonTwelve.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonTwelve.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 59:
            this.ActionPanelFive = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 60:
            this.ActionButtonThirteen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonThirteen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonThirteen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 61:
            this.ActionButtonFourteen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonFourteen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonFourteen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 62:
            this.ActionButtonFifteen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonFifteen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonFifteen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 63:
            this.ActionPanelSix = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 64:
            this.ActionButtonSixteen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonSixteen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonSixteen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 65:
            this.ActionButtonSeventeen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonSeventeen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonSeventeen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 66:
            this.ActionButtonEighteen = ((System.Windows.Controls.Button)(target));
            this.ActionButtonEighteen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.ActionButtonEighteen.Click += new System.Windows.RoutedEventHandler(this.OnSelectButtonClicked);
            return ;
            case 67:
            this.MainTabControl = ((System.Windows.Controls.TabControl)(target));
            this.MainTabControl.SelectionChanged += new System.Windows.Controls.SelectionChangedEventHandler(this.OnTabSelectionChanged);
            return ;
            case 68:
            this.MainTabItem = ((System.Windows.Controls.TabItem)(target));
            return ;
            case 69:
            this.MainTabBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 70:
            this.MainTabButtonOne = ((System.Windows.Controls.Button)(target));
            this.MainTabButtonOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.MainTabButtonOne.Drop += new System.Windows.DragEventHandler(this.AddItemOnDrop);
            this.MainTabButtonOne.Click += new System.Windows.RoutedEventHandler(this.OnAlternateButtonClicked);
            return ;
            case 71:
            this.MainTabButtonTwo = ((System.Windows.Controls.Button)(target));
            this.MainTabButtonTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.MainTabButtonTwo.Drop += new System.Windows.DragEventHandler(this.AddSecondItemOnDrop);
            this.MainTabButtonTwo.Click += new System.Windows.RoutedEventHandler(this.OnAlternateButtonClicked);
            return ;
            case 72:
            this.MainTabButtonThree = ((System.Windows.Controls.Button)(target));
            this.MainTabButtonThree.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnCategoryClick);
            this.MainTabButtonThree.Drop += new System.Windows.DragEventHandler(this.AddThirdItemOnDrop);
            this.MainTabButtonThree.Click += new System.Windows.RoutedEventHandler(this.OnAlternateButtonClicked);
            return ;
            case 73:
            this.SortByNameRadio = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 74:
            this.SortByDateRadio = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 75:
            this.SortBySizeRadio = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 76:
            this.PreviewImage = ((System.Windows.Controls.Image)(target));
            this.PreviewImage.Drop += new System.Windows.DragEventHandler(this.HandleDropWithConfirm);
            return ;
            case 77:
            this.PreviewPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 78:
            this.PreviewBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 79:
            this.PreviewTitleText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 80:
            this.PreviewPathText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 81:
            this.PreviewSizeText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 82:
            this.PreviewDateText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 83:
            this.PreviewTypeText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 84:
            this.PreviewNotesTextBox = ((System.Windows.Controls.TextBox)(target));
            return ;
            case 85:
            this.PreviewCountText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 86:
            this.PreviewButton = ((System.Windows.Controls.Button)(target));
            this.PreviewButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.PreviewButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            this.PreviewButton.Click += new System.Windows.RoutedEventHandler(this.CloseResetOverlay);
            return ;
            case 87:
            this.RenamePopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 88:
            this.RenameBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 89:
            this.RenameNewNameTextBox = ((System.Windows.Controls.TextBox)(target));
            this.RenameNewNameTextBox.TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.OnTitleTextChanged);
            return ;
            case 90:
            this.RenameOldNameTextBox = ((System.Windows.Controls.TextBox)(target));
            this.RenameOldNameTextBox.TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.OnDescriptionTextChanged);
            return ;
            case 91:
            this.RenameLabel = ((System.Windows.Controls.Label)(target));
            return ;
            case 92:
            this.RenameOkButton = ((System.Windows.Controls.Button)(target));
            this.RenameOkButton.Click += new System.Windows.RoutedEventHandler(this.SaveEdit);
            this.RenameOkButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.RenameOkButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 93:
            this.RenameCancelButton = ((System.Windows.Controls.Button)(target));
            this.RenameCancelButton.Click += new System.Windows.RoutedEventHandler(this.OnRestartClick);
            this.RenameCancelButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.RenameCancelButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 94:
            this.DeletePopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 95:
            this.DeleteBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 96:
            this.DeletePanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 97:
            this.DeleteMessageText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 98:
            this.DeleteConfirmButton = ((System.Windows.Controls.Button)(target));
            this.DeleteConfirmButton.Click += new System.Windows.RoutedEventHandler(this.OnDeleteClicked);
            this.DeleteConfirmButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.HighlightOnMouseEnter);
            this.DeleteConfirmButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 99:
            this.DeleteCancelButton = ((System.Windows.Controls.Button)(target));
            this.DeleteCancelButton.Click += new System.Windows.RoutedEventHandler(this.CloseDialogAndEnableControls);
            this.DeleteCancelButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.DeleteCancelButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 100:
            this.DriveList = ((System.Windows.Controls.ListBox)(target));
            this.DriveList.Drop += new System.Windows.DragEventHandler(this.HandleListDrop);
            this.DriveList.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(this.StartItemDrag);
            return ;
            case 101:
            this.FileListTwo = ((System.Windows.Controls.ListBox)(target));
            this.FileListTwo.Drop += new System.Windows.DragEventHandler(this.HandleListDrop);
            this.FileListTwo.PreviewMouseLeftButtonDown += new System.Windows.Input.MouseButtonEventHandler(this.StartItemDrag);
            return ;
            case 102:
            this.SecondTabItem = ((System.Windows.Controls.TabItem)(target));
            return ;
            case 103:
            this.SecondTabBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 104:
            this.SettingsGrid = ((System.Windows.Controls.Grid)(target));
            return ;
            case 105:
            this.SettingsLabelOne = ((System.Windows.Controls.Label)(target));
            return ;
            case 106:
            this.SettingsLabelTwo = ((System.Windows.Controls.Label)(target));
            return ;
            case 107:
            this.NameFilterBox = ((System.Windows.Controls.TextBox)(target));
            this.NameFilterBox.MouseEnter += new System.Windows.Input.MouseEventHandler(this.FocusInput);
            return ;
            case 108:
            this.SettingsLabelThree = ((System.Windows.Controls.Label)(target));
            return ;
            case 109:
            this.SettingsLabelFour = ((System.Windows.Controls.Label)(target));
            return ;
            case 110:
            this.LocationCombo = ((System.Windows.Controls.ComboBox)(target));
            this.LocationCombo.DropDownClosed += new System.EventHandler(this.OnCategorySelectionChanged);
            return ;
            case 111:
            this.SettingsTextBoxTwo = ((System.Windows.Controls.TextBox)(target));
            return ;
            case 112:
            this.SettingsLabelFive = ((System.Windows.Controls.Label)(target));
            return ;
            case 113:
            this.SettingsBrowseButton = ((System.Windows.Controls.Button)(target));
            this.SettingsBrowseButton.Click += new System.Windows.RoutedEventHandler(this.BrowseFolder);
            return ;
            case 114:
            this.ErrorText = ((System.Windows.Controls.TextBox)(target));
            return ;
            case 115:
            this.SettingsLabelSix = ((System.Windows.Controls.Label)(target));
            return ;
            case 116:
            this.IncludeSubfoldersCheck = ((System.Windows.Controls.CheckBox)(target));
            return ;
            case 117:
            this.ScanProgressBar = ((System.Windows.Controls.ProgressBar)(target));
            return ;
            case 118:
            this.ScanLabelOne = ((System.Windows.Controls.Label)(target));
            return ;
            case 119:
            this.DetailLabelOne = ((System.Windows.Controls.Label)(target));
            return ;
            case 120:
            this.DetailLabelTwo = ((System.Windows.Controls.Label)(target));
            return ;
            case 121:
            this.BottomBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 122:
            this.ScanResultsList = ((System.Windows.Controls.ListBox)(target));
            this.ScanResultsList.Drop += new System.Windows.DragEventHandler(this.OnFilesDropped);
            this.ScanResultsList.DragEnter += new System.Windows.DragEventHandler(this.OnFileDragEnter);
            this.ScanResultsList.MouseUp += new System.Windows.Input.MouseButtonEventHandler(this.OnListSelectionChanged);
            return ;
            case 123:
            this.ScanPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 124:
            this.ScanPopupBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 125:
            this.ScanPopupLabelOne = ((System.Windows.Controls.Label)(target));
            return ;
            case 126:
            this.ScanPopupLabelTwo = ((System.Windows.Controls.Label)(target));
            return ;
            case 127:
            this.ScanPopupLabelThree = ((System.Windows.Controls.Label)(target));
            return ;
            case 128:
            this.ScanPopupLabelFour = ((System.Windows.Controls.Label)(target));
            return ;
            case 129:
            this.ScanPopupTextBox = ((System.Windows.Controls.TextBox)(target));
            this.ScanPopupTextBox.TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.OnCodeTextChanged);
            return ;
            case 130:
            this.ScanPopupLabelFive = ((System.Windows.Controls.Label)(target));
            return ;
            case 131:
            this.ScanStartButton = ((System.Windows.Controls.Button)(target));
            this.ScanStartButton.Click += new System.Windows.RoutedEventHandler(this.OnSubmitClick);
            this.ScanStartButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ScanStartButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 132:
            this.ScanStopButton = ((System.Windows.Controls.Button)(target));
            this.ScanStopButton.Click += new System.Windows.RoutedEventHandler(this.OnCancelClick);
            this.ScanStopButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ScanStopButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 133:
            this.ScanPauseButton = ((System.Windows.Controls.Button)(target));
            this.ScanPauseButton.Click += new System.Windows.RoutedEventHandler(this.OnCancelClicked);
            this.ScanPauseButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ScanPauseButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 134:
            this.CancelButton = ((System.Windows.Controls.Button)(target));
            this.CancelButton.Click += new System.Windows.RoutedEventHandler(this.OnResetClicked);
            this.CancelButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.CancelButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 135:
            this.NextButton = ((System.Windows.Controls.Button)(target));
            this.NextButton.Click += new System.Windows.RoutedEventHandler(this.ValidateSearchInput);
            this.NextButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.NextButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 136:
            this.PreviousButton = ((System.Windows.Controls.Button)(target));
            this.PreviousButton.Click += new System.Windows.RoutedEventHandler(this.ResetView);
            this.PreviousButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.PreviousButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 137:
            this.ExpanderBorderOne = ((System.Windows.Controls.Border)(target));
            return ;
            case 138:
            this.ExpanderScrollViewer = ((System.Windows.Controls.ScrollViewer)(target));
            return ;
            case 139:
            this.ExpanderListOne = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 140:
            break;
            case 141:
            this.IncludeSubfoldersCheckBox = ((System.Windows.Controls.CheckBox)(target));
            this.IncludeSubfoldersCheckBox.Click += new System.Windows.RoutedEventHandler(this.SetFirstCheckFromSecond);
            return ;
            case 142:
            this.ExpanderTextBoxOne = ((System.Windows.Controls.TextBox)(target));
            return ;
            case 143:
            this.ExpanderTextBoxTwo = ((System.Windows.Controls.TextBox)(target));
            this.ExpanderTextBoxTwo.TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.OnNameTextChanged);
            return ;
            case 144:
            this.ExpanderLabelOne = ((System.Windows.Controls.Label)(target));
            return ;
            case 145:
            this.ExpanderTextBoxThree = ((System.Windows.Controls.TextBox)(target));
            this.ExpanderTextBoxThree.TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.OnLabelTextChanged);
            return ;
            case 146:
            this.ExpanderLabelTwo = ((System.Windows.Controls.Label)(target));
            return ;
            case 147:
            this.ExpanderLabelThree = ((System.Windows.Controls.Label)(target));
            return ;
            case 148:
            this.ExpanderOne = ((System.Windows.Controls.Expander)(target));
            this.ExpanderOne.Expanded += new System.Windows.RoutedEventHandler(this.OnScrollBottomClick);
            this.ExpanderOne.Collapsed += new System.Windows.RoutedEventHandler(this.OnValidateRadioClick);
            return ;
            case 149:
            this.ExpanderTextOne = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 150:
            this.OptionBorderOne = ((System.Windows.Controls.Border)(target));
            return ;
            case 151:
            this.OptionPanelOne = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 152:
            this.OptionRadioOne = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioOne.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 153:
            this.OptionRadioTwo = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioTwo.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 154:
            this.OptionRadioThree = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioThree.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 155:
            this.OptionBorderTwo = ((System.Windows.Controls.Border)(target));
            return ;
            case 156:
            this.OptionPanelTwo = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 157:
            this.OptionRadioFour = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioFour.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 158:
            this.OptionRadioFive = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioFive.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 159:
            this.OptionRadioSix = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioSix.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 160:
            this.OptionBorderThree = ((System.Windows.Controls.Border)(target));
            return ;
            case 161:
            this.OptionPanelThree = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 162:
            this.OptionRadioSeven = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioSeven.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 163:
            this.OptionRadioEight = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioEight.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 164:
            this.OptionRadioNine = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioNine.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 165:
            this.OptionBorderFour = ((System.Windows.Controls.Border)(target));
            return ;
            case 166:
            this.OptionPanelFour = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 167:
            this.OptionRadioTen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioTen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 168:
            this.OptionRadioEleven = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioEleven.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 169:
            this.OptionRadioTwelve = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioTwelve.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 170:
            this.OptionBorderFive = ((System.Windows.Controls.Border)(target));
            return ;
            case 171:
            this.OptionPanelFive = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 172:
            this.OptionRadioThirteen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioThirteen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 173:
            this.OptionRadioFourteen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioFourteen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 174:
            this.OptionRadioFifteen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioFifteen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 175:
            this.OptionBorderSix = ((System.Windows.Controls.Border)(target));
            return ;
            case 176:
            this.OptionPanelSix = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 177:
            this.OptionRadioSixteen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioSixteen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 178:
            this.OptionRadioSeventeen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioSeventeen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 179:
            this.OptionRadioEighteen = ((System.Windows.Controls.RadioButton)(target));
            this.OptionRadioEighteen.Checked += new System.Windows.RoutedEventHandler(this.OnOptionSelected);
            return ;
            case 180:
            this.ExpanderTwo = ((System.Windows.Controls.Expander)(target));
            return ;
            case 181:
            this.ExpanderTextTwo = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 182:
            this.ExpanderRadioOne = ((System.Windows.Controls.RadioButton)(target));
            this.ExpanderRadioOne.Checked += new System.Windows.RoutedEventHandler(this.ShowDefaultHint);
            return ;
            case 183:
            this.ExpanderRadioTwo = ((System.Windows.Controls.RadioButton)(target));
            this.ExpanderRadioTwo.Checked += new System.Windows.RoutedEventHandler(this.ShowAlternateHint);
            return ;
            case 184:
            this.ExpanderThree = ((System.Windows.Controls.Expander)(target));
            this.ExpanderThree.Expanded += new System.Windows.RoutedEventHandler(this.OnFocusBottomClick);
            this.ExpanderThree.Collapsed += new System.Windows.RoutedEventHandler(this.OnCollapseExpanderClick);
            return ;
            case 185:
            this.ExpanderTextThree = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 186:
            this.ExpanderTextBoxFour = ((System.Windows.Controls.TextBox)(target));
            return ;
            case 187:
            this.ExpanderButtonOne = ((System.Windows.Controls.Button)(target));
            this.ExpanderButtonOne.Click += new System.Windows.RoutedEventHandler(this.OnNewClicked);
            this.ExpanderButtonOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ExpanderButtonOne.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 188:
            this.ExpanderButtonTwo = ((System.Windows.Controls.Button)(target));
            this.ExpanderButtonTwo.Click += new System.Windows.RoutedEventHandler(this.OnSubmitClicked);
            this.ExpanderButtonTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ExpanderButtonTwo.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 189:
            this.ExpanderPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 190:
            this.ExpanderPopupBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 191:
            this.ExpanderPopupPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 192:
            this.ExpanderPopupTextOne = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 193:
            this.ExpanderPopupTextTwo = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 194:
            this.ExpanderPopupTextThree = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 195:
            this.ExpanderPopupTextFour = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 196:
            this.ExpanderPopupButton = ((System.Windows.Controls.Button)(target));
            this.ExpanderPopupButton.Click += new System.Windows.RoutedEventHandler(this.OnResetViewClick);
            this.ExpanderPopupButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ExpanderPopupButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 197:
            this.ThirdTabItem = ((System.Windows.Controls.TabItem)(target));
            return ;
            case 198:
            this.ThirdTabBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 199:
            this.ThirdTabScrollViewer = ((System.Windows.Controls.ScrollViewer)(target));
            return ;
            case 200:
            this.ThirdTabExpanderOne = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderOne.Expanded += new System.Windows.RoutedEventHandler(this.OnShowVvClick);
            this.ThirdTabExpanderOne.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideVvClick);
            return ;
            case 201:
            this.ThirdTabBorderOne = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderOne.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderOne.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListAClick);
            return ;
            case 202:
            this.ThirdTabListOne = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 203:
            this.ThirdTabButtonOne = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonOne.Click += new System.Windows.RoutedEventHandler(this.PopulateList01);
            this.ThirdTabButtonOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonOne.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 204:
            this.ThirdTabExpanderTwo = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderTwo.Expanded += new System.Windows.RoutedEventHandler(this.OnShowVzClick);
            this.ThirdTabExpanderTwo.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideVzClick);
            return ;
            case 205:
            this.ThirdTabBorderTwo = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderTwo.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderTwo.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListBClick);
            return ;
            case 206:
            this.ThirdTabListTwo = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 207:
            this.ThirdTabButtonTwo = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonTwo.Click += new System.Windows.RoutedEventHandler(this.PopulateList02);
            this.ThirdTabButtonTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonTwo.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 208:
            this.ThirdTabExpanderThree = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderThree.Expanded += new System.Windows.RoutedEventHandler(this.OnShowWdClick);
            this.ThirdTabExpanderThree.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideWdClick);
            return ;
            case 209:
            this.ThirdTabBorderThree = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderThree.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderThree.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderThree.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListCClick);
            return ;
            case 210:
            this.ThirdTabListThree = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 211:
            this.ThirdTabButtonThree = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonThree.Click += new System.Windows.RoutedEventHandler(this.PopulateList03);
            this.ThirdTabButtonThree.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonThree.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 212:
            this.ThirdTabExpanderFour = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderFour.Expanded += new System.Windows.RoutedEventHandler(this.OnShowWhClick);
            this.ThirdTabExpanderFour.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideWhClick);
            return ;
            case 213:
            this.ThirdTabBorderFour = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderFour.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderFour.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderFour.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListDClick);
            return ;
            case 214:
            this.ThirdTabListFour = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 215:
            this.ThirdTabButtonFour = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonFour.Click += new System.Windows.RoutedEventHandler(this.PopulateList04);
            this.ThirdTabButtonFour.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonFour.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 216:
            this.ThirdTabExpanderFive = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderFive.Expanded += new System.Windows.RoutedEventHandler(this.OnShowWlClick);
            this.ThirdTabExpanderFive.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideWlClick);
            return ;
            case 217:
            this.ThirdTabBorderFive = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderFive.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderFive.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderFive.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListEClick);
            return ;
            case 218:
            this.ThirdTabListFive = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 219:
            this.ThirdTabButtonFive = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonFive.Click += new System.Windows.RoutedEventHandler(this.PopulateList05);
            this.ThirdTabButtonFive.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonFive.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 220:
            this.ThirdTabExpanderSix = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderSix.Expanded += new System.Windows.RoutedEventHandler(this.OnShowWpClick);
            this.ThirdTabExpanderSix.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideWpClick);
            return ;
            case 221:
            this.ThirdTabBorderSix = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderSix.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderSix.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderSix.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListFClick);
            return ;
            case 222:
            this.ThirdTabListSix = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 223:
            this.ThirdTabButtonSix = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonSix.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonSix.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            this.ThirdTabButtonSix.Click += new System.Windows.RoutedEventHandler(this.PopulateList06);
            return ;
            case 224:
            this.ThirdTabExpanderSeven = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderSeven.Expanded += new System.Windows.RoutedEventHandler(this.OnShowWtClick);
            this.ThirdTabExpanderSeven.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideWtClick);
            return ;
            case 225:
            this.ThirdTabBorderSeven = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderSeven.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderSeven.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderSeven.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListGClick);
            return ;
            case 226:
            this.ThirdTabListSeven = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 227:
            this.ThirdTabButtonSeven = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonSeven.Click += new System.Windows.RoutedEventHandler(this.PopulateList07);
            this.ThirdTabButtonSeven.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonSeven.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 228:
            this.ThirdTabExpanderEight = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderEight.Expanded += new System.Windows.RoutedEventHandler(this.OnShowWxClick);
            this.ThirdTabExpanderEight.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideWxClick);
            return ;
            case 229:
            this.ThirdTabBorderEight = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderEight.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderEight.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderEight.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListHClick);
            return ;
            case 230:
            this.ThirdTabListEight = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 231:
            this.ThirdTabButtonEight = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonEight.Click += new System.Windows.RoutedEventHandler(this.PopulatePrefixedList);
            this.ThirdTabButtonEight.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonEight.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 232:
            this.ThirdTabExpanderNine = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderNine.Expanded += new System.Windows.RoutedEventHandler(this.OnShowXbClick);
            this.ThirdTabExpanderNine.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideXbClick);
            return ;
            case 233:
            this.ThirdTabBorderNine = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderNine.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderNine.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderNine.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListIClick);
            return ;
            case 234:
            this.ThirdTabListNine = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 235:
            this.ThirdTabButtonNine = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonNine.Click += new System.Windows.RoutedEventHandler(this.PopulateList09);
            this.ThirdTabButtonNine.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonNine.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 236:
            this.ThirdTabExpanderTen = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderTen.Expanded += new System.Windows.RoutedEventHandler(this.OnShowXfClick);
            this.ThirdTabExpanderTen.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideXfClick);
            return ;
            case 237:
            this.ThirdTabBorderTen = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderTen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderTen.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderTen.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListJClick);
            return ;
            case 238:
            this.ThirdTabListTen = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 239:
            this.ThirdTabButtonTen = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonTen.Click += new System.Windows.RoutedEventHandler(this.PopulateList10);
            this.ThirdTabButtonTen.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonTen.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 240:
            this.ThirdTabExpanderEleven = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderEleven.Expanded += new System.Windows.RoutedEventHandler(this.OnShowXjClick);
            this.ThirdTabExpanderEleven.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideXjClick);
            return ;
            case 241:
            this.ThirdTabBorderEleven = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderEleven.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderEleven.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderEleven.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListKClick);
            return ;
            case 242:
            this.ThirdTabListEleven = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 243:
            this.ThirdTabButtonEleven = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonEleven.Click += new System.Windows.RoutedEventHandler(this.PopulateList11);
            this.ThirdTabButtonEleven.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonEleven.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 244:
            this.ThirdTabExpanderTwelve = ((System.Windows.Controls.Expander)(target));
            this.ThirdTabExpanderTwelve.Expanded += new System.Windows.RoutedEventHandler(this.OnShowXnClick);
            this.ThirdTabExpanderTwelve.Collapsed += new System.Windows.RoutedEventHandler(this.OnHideXnClick);
            return ;
            case 245:
            this.ThirdTabBorderTwelve = ((System.Windows.Controls.Border)(target));
            this.ThirdTabBorderTwelve.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseEnter);
            this.ThirdTabBorderTwelve.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnBorderMouseLeave);
            this.ThirdTabBorderTwelve.MouseDown += new System.Windows.Input.MouseButtonEventHandler(this.OnShowListLClick);
            return ;
            case 246:
            this.ThirdTabListTwelve = ((System.Windows.Controls.ListBox)(target));
            return ;
            case 247:
            this.ThirdTabButtonTwelve = ((System.Windows.Controls.Button)(target));
            this.ThirdTabButtonTwelve.Click += new System.Windows.RoutedEventHandler(this.PopulateList12);
            this.ThirdTabButtonTwelve.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.ThirdTabButtonTwelve.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 248:
            this.FourthTabItem = ((System.Windows.Controls.TabItem)(target));
            return ;
            case 249:
            this.FourthTabBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 250:
            this.FourthTabScrollViewer = ((System.Windows.Controls.ScrollViewer)(target));
            return ;
            case 251:
            this.FourthTabExpander = ((System.Windows.Controls.Expander)(target));
            return ;
            case 252:
            this.FourthTabButton = ((System.Windows.Controls.Button)(target));
            this.FourthTabButton.Click += new System.Windows.RoutedEventHandler(this.ShowSettingsHelp);
            this.FourthTabButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.FourthTabButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 253:
            this.FourthTabCheckBoxOne = ((System.Windows.Controls.CheckBox)(target));
            this.FourthTabCheckBoxOne.Click += new System.Windows.RoutedEventHandler(this.ResetTabStates);
            return ;
            case 254:
            this.FourthTabCheckBoxTwo = ((System.Windows.Controls.CheckBox)(target));
            return ;
            case 255:
            this.CompactViewRadio = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 256:
            this.FourthTabRadioTwo = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 257:
            this.FourthTabRadioThree = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 258:
            this.FourthTabCheckBoxThree = ((System.Windows.Controls.CheckBox)(target));
            this.FourthTabCheckBoxThree.Click += new System.Windows.RoutedEventHandler(this.SetSecondCheckFromFirst);
            return ;
            case 259:
            this.FourthTabCheckBoxFour = ((System.Windows.Controls.CheckBox)(target));
            return ;
            case 260:
            this.FourthTabRadioFour = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 261:
            this.FourthTabRadioFive = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 262:
            this.FourthTabRadioSix = ((System.Windows.Controls.RadioButton)(target));
            return ;
            case 263:
            this.FirstSlider = ((System.Windows.Controls.Slider)(target));
            this.FirstSlider.ValueChanged += new System.Windows.RoutedPropertyChangedEventHandler<double>(this.OnFirstSliderChanged);
            return ;
            case 264:
            this.FirstSliderLabel = ((System.Windows.Controls.Label)(target));
            return ;
            case 265:
            this.SecondSlider = ((System.Windows.Controls.Slider)(target));
            this.SecondSlider.ValueChanged += new System.Windows.RoutedPropertyChangedEventHandler<double>(this.OnSecondSliderChanged);
            return ;
            case 266:
            this.SecondSliderLabel = ((System.Windows.Controls.Label)(target));
            return ;
            case 267:
            this.ThirdSlider = ((System.Windows.Controls.Slider)(target));
            this.ThirdSlider.ValueChanged += new System.Windows.RoutedPropertyChangedEventHandler<double>(this.OnThirdSliderChanged);
            return ;
            case 268:
            this.ThirdSliderLabel = ((System.Windows.Controls.Label)(target));
            return ;
            case 269:
            this.RecurseCheckBox = ((System.Windows.Controls.CheckBox)(target));
            return ;
            case 270:
            this.SortComboBox = ((System.Windows.Controls.ComboBox)(target));
            this.SortComboBox.DropDownClosed += new System.EventHandler(this.OnFilterSelectionChanged);
            return ;
            case 271:
            this.FilterComboBox = ((System.Windows.Controls.ComboBox)(target));
            return ;
            case 272:
            this.FourthTabButtonTwo = ((System.Windows.Controls.Button)(target));
            this.FourthTabButtonTwo.Click += new System.Windows.RoutedEventHandler(this.SaveOptionsAndReport);
            this.FourthTabButtonTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.FourthTabButtonTwo.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 273:
            this.FourthTabPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 274:
            this.FourthTabPopupBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 275:
            this.FourthTabPopupPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 276:
            this.FourthTabPopupTextOne = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 277:
            this.FourthTabPopupTextTwo = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 278:
            this.FourthTabPopupTextThree = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 279:
            this.FourthTabPopupTextFour = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 280:
            this.FourthTabPopupTextFive = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 281:
            this.FourthTabPopupTextSix = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 282:
            this.FourthTabPopupTextSeven = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 283:
            this.FourthTabPopupTextEight = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 284:
            this.FourthTabPopupTextNine = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 285:
            this.FourthTabPopupTextTen = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 286:
            this.FourthTabPopupTextEleven = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 287:
            this.FourthTabPopupTextTwelve = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 288:
            this.FourthTabPopupTextThirteen = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 289:
            this.FourthTabPopupTextFourteen = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 290:
            this.FourthTabButtonThree = ((System.Windows.Controls.Button)(target));
            this.FourthTabButtonThree.Click += new System.Windows.RoutedEventHandler(this.OnStopAnimationClick);
            this.FourthTabButtonThree.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.FourthTabButtonThree.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 291:
            this.FourthTabExpanderTwo = ((System.Windows.Controls.Expander)(target));
            this.FourthTabExpanderTwo.Expanded += new System.Windows.RoutedEventHandler(this.OnScrollToEndClick);
            return ;
            case 292:
            this.FourthTabComboBox = ((System.Windows.Controls.ComboBox)(target));
            return ;
            case 293:
            this.FourthTabButtonFour = ((System.Windows.Controls.Button)(target));
            this.FourthTabButtonFour.Click += new System.Windows.RoutedEventHandler(this.OnApplyFilterClick);
            this.FourthTabButtonFour.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.FourthTabButtonFour.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 294:
            this.FourthTabButtonFive = ((System.Windows.Controls.Button)(target));
            this.FourthTabButtonFive.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.FourthTabButtonFive.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            this.FourthTabButtonFive.Click += new System.Windows.RoutedEventHandler(this.ExportMissingFilesReport);
            return ;
            case 295:
            this.FifthPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 296:
            this.FifthPopupBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 297:
            this.FifthPopupPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 298:
            this.FifthPopupTextOne = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 299:
            this.FifthPopupTextTwo = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 300:
            this.FifthPopupTextThree = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 301:
            this.FifthPopupButton = ((System.Windows.Controls.Button)(target));
            this.FifthPopupButton.Click += new System.Windows.RoutedEventHandler(this.OnClosePanelClick);
            this.FifthPopupButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.FifthPopupButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 302:
            this.SixthPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 303:
            this.SixthPopupBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 304:
            this.SixthPopupPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 305:
            this.SixthPopupTextOne = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 306:
            this.SixthPopupTextTwo = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 307:
            this.SixthPopupList = ((System.Windows.Controls.ListBox)(target));
            this.SixthPopupList.MouseEnter += new System.Windows.Input.MouseEventHandler(this.PreviewListItemMove);
            return ;
            case 308:
            this.SixthPopupButton = ((System.Windows.Controls.Button)(target));
            this.SixthPopupButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.SixthPopupButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            this.SixthPopupButton.Click += new System.Windows.RoutedEventHandler(this.CloseResultsOverlay);
            return ;
            case 309:
            this.SixthPopupExpander = ((System.Windows.Controls.Expander)(target));
            this.SixthPopupExpander.Expanded += new System.Windows.RoutedEventHandler(this.OnNoOpClick);
            return ;
            case 310:
            ((System.Windows.Documents.Hyperlink)(target)).RequestNavigate += new System.Windows.Navigation.RequestNavigateEventHandler(this.OnHyperlinkNavigate);
            return ;
            case 311:
            ((System.Windows.Documents.Hyperlink)(target)).RequestNavigate += new System.Windows.Navigation.RequestNavigateEventHandler(this.OnHyperlinkNavigate);
            return ;
            case 312:
            ((System.Windows.Documents.Hyperlink)(target)).RequestNavigate += new System.Windows.Navigation.RequestNavigateEventHandler(this.OnHyperlinkNavigate);
            return ;
            case 313:
            this.SeventhExpander = ((System.Windows.Controls.Expander)(target));
            this.SeventhExpander.Expanded += new System.Windows.RoutedEventHandler(this.OnScrollToEndRepeatClick);
            return ;
            case 314:
            this.SeventhText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 315:
            this.SeventhLabelOne = ((System.Windows.Controls.Label)(target));
            return ;
            case 316:
            this.SeventhLabelTwo = ((System.Windows.Controls.Label)(target));
            return ;
            case 317:
            this.SeventhButton = ((System.Windows.Controls.Button)(target));
            this.SeventhButton.Click += new System.Windows.RoutedEventHandler(this.BrowseForFile);
            this.SeventhButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.SeventhButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 318:
            this.SeventhPopup = ((System.Windows.Controls.Primitives.Popup)(target));
            return ;
            case 319:
            this.SeventhPopupBorder = ((System.Windows.Controls.Border)(target));
            return ;
            case 320:
            this.SeventhPopupPanel = ((System.Windows.Controls.StackPanel)(target));
            return ;
            case 321:
            this.SeventhPopupText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 322:
            this.SeventhPopupButton = ((System.Windows.Controls.Button)(target));
            this.SeventhPopupButton.Click += new System.Windows.RoutedEventHandler(this.CloseFileDialogOverlay);
            this.SeventhPopupButton.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.SeventhPopupButton.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 323:
            this.EighthExpander = ((System.Windows.Controls.Expander)(target));
            this.EighthExpander.Expanded += new System.Windows.RoutedEventHandler(this.OnScrollToEndRepeatClick);
            return ;
            case 324:
            this.WindowTitleText = ((System.Windows.Controls.TextBlock)(target));
            return ;
            case 325:
            ((System.Windows.Documents.Hyperlink)(target)).RequestNavigate += new System.Windows.Navigation.RequestNavigateEventHandler(this.OnHyperlinkNavigate);
            return ;
            case 326:
            this.EighthButtonOne = ((System.Windows.Controls.Button)(target));
            this.EighthButtonOne.Click += new System.Windows.RoutedEventHandler(this.OnResultsButtonClick);
            this.EighthButtonOne.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.EighthButtonOne.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            case 327:
            this.EighthButtonTwo = ((System.Windows.Controls.Button)(target));
            this.EighthButtonTwo.Click += new System.Windows.RoutedEventHandler(this.ShowHelp);
            this.EighthButtonTwo.MouseEnter += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseEnter);
            this.EighthButtonTwo.MouseLeave += new System.Windows.Input.MouseEventHandler(this.OnButtonMouseLeave);
            return ;
            }
            this.IsClosing = true;
        }
    }
}

#pragma warning restore 1591
