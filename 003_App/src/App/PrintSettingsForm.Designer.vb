Namespace App
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintSettingsForm))
        Me.NavigationTree = New System.Windows.Forms.TreeView()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.PrinterLabel = New System.Windows.Forms.Label()
        Me.PrinterComboBox = New System.Windows.Forms.ComboBox()
        Me.PaperSizeComboBox2 = New System.Windows.Forms.ComboBox()
        Me.StatusBarControl = New System.Windows.Forms.StatusBar()
        Me.StatusPanel = New System.Windows.Forms.StatusBarPanel()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.SourceFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.HelpToolTip = New System.Windows.Forms.ToolTip(Me._components)
        Me.FolderDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.CaptionLabel = New System.Windows.Forms.Label()
        Me.GeneralTab = New System.Windows.Forms.TabPage()
        Me.MarginsGroup = New System.Windows.Forms.GroupBox()
        Me.ColorGroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ColorLabel = New System.Windows.Forms.Label()
        Me.GrayscaleCheckBox = New System.Windows.Forms.CheckBox()
        Me.ShowPreviewCheckBox = New System.Windows.Forms.CheckBox()
        Me.ShowHeaderCheckBox = New System.Windows.Forms.CheckBox()
        Me.OrientationGroup = New System.Windows.Forms.GroupBox()
        Me.PortraitRadio = New System.Windows.Forms.RadioButton()
        Me.LandscapeRadio = New System.Windows.Forms.RadioButton()
        Me.RadioOptionThird = New System.Windows.Forms.RadioButton()
        Me.FitRadio = New System.Windows.Forms.RadioButton()
        Me.ActualSizeRadio = New System.Windows.Forms.RadioButton()
        Me.ShowFooterCheckBox = New System.Windows.Forms.CheckBox()
        Me.PrintBackgroundCheckBox = New System.Windows.Forms.CheckBox()
        Me.MarginsTab = New System.Windows.Forms.TabPage()
        Me.HeaderGroup = New System.Windows.Forms.GroupBox()
        Me.DuplexCheckBox = New System.Windows.Forms.CheckBox()
        Me.HeaderLabel = New System.Windows.Forms.Label()
        Me.DataPathBox = New System.Windows.Forms.TextBox()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.FooterTab = New System.Windows.Forms.TabPage()
        Me.FooterGroup = New System.Windows.Forms.GroupBox()
        Me.FooterRichTextBox = New System.Windows.Forms.RichTextBox()
        Me.FooterTextBox = New System.Windows.Forms.TextBox()
        Me.HeaderTab = New System.Windows.Forms.TabPage()
        Me.ScaleGroup = New System.Windows.Forms.GroupBox()
        Me.ScaleLabel3 = New System.Windows.Forms.Label()
        Me.AlignmentToolBar = New System.Windows.Forms.ToolBar()
        Me.PrintToolBarButton = New System.Windows.Forms.ToolBarButton()
        Me.PreviewToolBarButton = New System.Windows.Forms.ToolBarButton()
        Me.CloseToolBarButton = New System.Windows.Forms.ToolBarButton()
        Me.PrintButton = New System.Windows.Forms.Button()
        Me.FilePathTextBox = New System.Windows.Forms.TextBox()
        Me.FilePathLabel = New System.Windows.Forms.Label()
        Me.FileTab = New System.Windows.Forms.TabPage()
        Me.StyleGroupBox = New System.Windows.Forms.GroupBox()
        Me.BackColorPicker = New VScodePrint.ColorPicker()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.ScaleNumeric = New System.Windows.Forms.NumericUpDown()
        Me.ScaleLabel = New System.Windows.Forms.Label()
        Me.UnitLabel = New System.Windows.Forms.Label()
        Me.PreviewTab = New System.Windows.Forms.TabPage()
        Me.PreviewGroup = New System.Windows.Forms.GroupBox()
        Me.ForeColorPicker = New VScodePrint.ColorPicker()
        Me.HeaderColorPicker = New VScodePrint.ColorPicker()
        Me.AutoPreviewCheckBox = New System.Windows.Forms.CheckBox()
        Me.PreviewLabel = New System.Windows.Forms.Label()
        Me.ZoomLabel = New System.Windows.Forms.Label()
        Me.ColorTargetBox = New System.Windows.Forms.ComboBox()
        Me.ZoomTab = New System.Windows.Forms.TabPage()
        Me.ZoomGroup = New System.Windows.Forms.GroupBox()
        Me.FitWidthCheckBox = New System.Windows.Forms.CheckBox()
        Me.PageLabel = New System.Windows.Forms.Label()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.HeaderInput = New System.Windows.Forms.TextBox()
        Me.PageRangeTab = New System.Windows.Forms.TabPage()
        Me.PageRangeGroup = New System.Windows.Forms.GroupBox()
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox()
        Me.GrayscaleRadio = New System.Windows.Forms.RadioButton()
        Me.PageRangeLabel = New System.Windows.Forms.Label()
        Me.AllPagesRadio = New System.Windows.Forms.RadioButton()
        Me.MonochromeRadio = New System.Windows.Forms.RadioButton()
        Me.ElementList = New System.Windows.Forms.ListBox()
        Me.ColorGroupBox3 = New System.Windows.Forms.GroupBox()
        Me.ElementColorPicker = New VScodePrint.ColorPicker()
        Me.TitleLabel = New System.Windows.Forms.Label()
        Me.SubtitleLabel = New System.Windows.Forms.Label()
        Me.ColorLevelCombo = New System.Windows.Forms.ComboBox()
        Me.GeneralTabPage = New System.Windows.Forms.TabPage()
        Me.FilterGroupBox = New System.Windows.Forms.GroupBox()
        Me.LineSpacingInput = New System.Windows.Forms.NumericUpDown()
        Me.QualityLabel = New System.Windows.Forms.Label()
        Me.IncludeHeadersCheckBox = New System.Windows.Forms.CheckBox()
        Me.RangeGroupBox = New System.Windows.Forms.GroupBox()
        Me.AllPagesRadioButton = New System.Windows.Forms.RadioButton()
        Me.CurrentPageRadioButton = New System.Windows.Forms.RadioButton()
        Me.CustomRangeRadioButton = New System.Windows.Forms.RadioButton()
        Me.AdvancedTabPage = New System.Windows.Forms.TabPage()
        Me.ColorGroupBox = New System.Windows.Forms.GroupBox()
        Me.UseCustomFontCheckBox = New System.Windows.Forms.CheckBox()
        Me.UseDefaultFontCheckBox = New System.Windows.Forms.CheckBox()
        Me.BottomMarginUpDown = New System.Windows.Forms.NumericUpDown()
        Me.RightMarginInput = New System.Windows.Forms.NumericUpDown()
        Me.PointSizeNumeric = New System.Windows.Forms.NumericUpDown()
        Me.BottomMarginInput = New System.Windows.Forms.NumericUpDown()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.ColorNameCombo = New System.Windows.Forms.ComboBox()
        Me.ZoomGroupBox = New System.Windows.Forms.GroupBox()
        Me.FitToWidthRadioButton = New System.Windows.Forms.RadioButton()
        Me.ActualSizeRadioButton = New System.Windows.Forms.RadioButton()
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.PreviewPictureBox = New System.Windows.Forms.PictureBox()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.WarningLabel = New System.Windows.Forms.Label()
        Me.ErrorLabel = New System.Windows.Forms.Label()
        Me.FontGroupBox = New System.Windows.Forms.GroupBox()
        Me.FontComboBox = New System.Windows.Forms.ComboBox()
        Me.FontLabel = New System.Windows.Forms.Label()
        Me.PreviewTabPage = New System.Windows.Forms.TabPage()
        Me.MarginsGroupBox = New System.Windows.Forms.GroupBox()
        Me.CenterComboBox = New System.Windows.Forms.ComboBox()
        Me.DuplexComboBox = New System.Windows.Forms.ComboBox()
        Me.CollationComboBox = New System.Windows.Forms.ComboBox()
        Me.DuplexLabel = New System.Windows.Forms.Label()
        Me.CollationLabel = New System.Windows.Forms.Label()
        Me.CopiesLabel = New System.Windows.Forms.Label()
        Me.OrientationGroupBox = New System.Windows.Forms.GroupBox()
        Me.PaperSizeComboBox = New System.Windows.Forms.ComboBox()
        Me.ScaleComboBox = New System.Windows.Forms.ComboBox()
        Me.DpiComboBox = New System.Windows.Forms.ComboBox()
        Me.ScaleLabel2 = New System.Windows.Forms.Label()
        Me.PaperSizeLabel = New System.Windows.Forms.Label()
        Me.MarginLabel = New System.Windows.Forms.Label()
        Me.ExportTabPage = New System.Windows.Forms.TabPage()
        Me.DestinationGroupBox = New System.Windows.Forms.GroupBox()
        Me.FontOptionsPanel = New System.Windows.Forms.Panel()
        Me.FontSizeBox = New System.Windows.Forms.ComboBox()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.BackgroundColorPicker = New VScodePrint.ColorPicker()
        Me.PagesLabel = New System.Windows.Forms.Label()
        Me.BorderColorPicker = New VScodePrint.ColorPicker()
        Me.EncodingComboBox = New System.Windows.Forms.ComboBox()
        Me.FileNameLabel = New System.Windows.Forms.Label()
        Me.DestinationLabel = New System.Windows.Forms.Label()
        Me.BoldCheck = New System.Windows.Forms.CheckBox()
        Me.SampleLabel = New System.Windows.Forms.Label()
        Me.ColorUsingCombo = New System.Windows.Forms.ComboBox()
        Me.ColorLabel2 = New System.Windows.Forms.Label()
        Me.EmbedFontsCheckBox = New System.Windows.Forms.CheckBox()
        Me.FontItemList = New System.Windows.Forms.ListBox()
        Me.ProgressLabel = New System.Windows.Forms.Label()
        Me.MainTabControl = New System.Windows.Forms.TabControl()
        Me.FontTab = New System.Windows.Forms.TabPage()
        Me.MarginGroupBox = New System.Windows.Forms.GroupBox()
        Me.ItalicCheckBox = New System.Windows.Forms.CheckBox()
        Me.UnderlineCheckBox = New System.Windows.Forms.CheckBox()
        Me.StrikeoutCheckBox = New System.Windows.Forms.CheckBox()
        Me.BoldCheckBox = New System.Windows.Forms.CheckBox()
        Me.BrowseButton2 = New System.Windows.Forms.Button()
        Me.ThumbnailImageList = New System.Windows.Forms.ImageList(Me._components)
        Me.SaveButton = New System.Windows.Forms.Button()
        Me.SaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.OptionsSplitter = New System.Windows.Forms.SplitContainer()
        Me.ApplyButton = New System.Windows.Forms.Button()
        Me.PreviewControl = New BelveNex.PrintPreview.S1PrintPreviewControl()
        CType(Me.StatusPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GeneralTab.SuspendLayout()
        Me.MarginsGroup.SuspendLayout()
        Me.ColorGroupBox2.SuspendLayout()
        Me.OrientationGroup.SuspendLayout()
        Me.MarginsTab.SuspendLayout()
        Me.HeaderGroup.SuspendLayout()
        Me.FooterTab.SuspendLayout()
        Me.FooterGroup.SuspendLayout()
        Me.HeaderTab.SuspendLayout()
        Me.ScaleGroup.SuspendLayout()
        Me.FileTab.SuspendLayout()
        Me.StyleGroupBox.SuspendLayout()
        CType(Me.ScaleNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviewTab.SuspendLayout()
        Me.PreviewGroup.SuspendLayout()
        Me.ZoomTab.SuspendLayout()
        Me.ZoomGroup.SuspendLayout()
        Me.PageRangeTab.SuspendLayout()
        Me.PageRangeGroup.SuspendLayout()
        Me.ColorGroupBox3.SuspendLayout()
        Me.GeneralTabPage.SuspendLayout()
        Me.FilterGroupBox.SuspendLayout()
        CType(Me.LineSpacingInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RangeGroupBox.SuspendLayout()
        Me.AdvancedTabPage.SuspendLayout()
        Me.ColorGroupBox.SuspendLayout()
        CType(Me.BottomMarginUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RightMarginInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PointSizeNumeric, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BottomMarginInput, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ZoomGroupBox.SuspendLayout()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FontGroupBox.SuspendLayout()
        Me.PreviewTabPage.SuspendLayout()
        Me.MarginsGroupBox.SuspendLayout()
        Me.OrientationGroupBox.SuspendLayout()
        Me.ExportTabPage.SuspendLayout()
        Me.DestinationGroupBox.SuspendLayout()
        Me.FontOptionsPanel.SuspendLayout()
        Me.MainTabControl.SuspendLayout()
        Me.FontTab.SuspendLayout()
        Me.MarginGroupBox.SuspendLayout()
        CType(Me.OptionsSplitter, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.OptionsSplitter.Panel1.SuspendLayout()
        Me.OptionsSplitter.Panel2.SuspendLayout()
        Me.OptionsSplitter.SuspendLayout()
        Me.SuspendLayout()
        '
        'NavigationTree
        '
        Me.NavigationTree.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.NavigationTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.NavigationTree, StringTable.ReadString(43218))
        Me.NavigationTree.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.NavigationTree.HideSelection = False
        Me.NavigationTree.ImageList = Me.SmallImageList
        Me.NavigationTree.Name = StringTable.ReadString(43218)
        Me.NavigationTree.ShowPlusMinus = False
        Me.NavigationTree.ShowRootLines = False
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject(StringTable.ReadString(43239)), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SmallImageList.Images.SetKeyName(0, StringTable.ReadString(32006))
        Me.SmallImageList.Images.SetKeyName(1, StringTable.ReadString(43269))
        Me.SmallImageList.Images.SetKeyName(2, StringTable.ReadString(43279))
        Me.SmallImageList.Images.SetKeyName(3, StringTable.ReadString(32327))
        '
        'PrinterLabel
        '
        Me.PrinterLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PrinterLabel, StringTable.ReadString(43284))
        Me.PrinterLabel.Name = StringTable.ReadString(43284)
        '
        'PrinterComboBox
        '
        Me.PrinterComboBox.FormattingEnabled = True
        resources.ApplyResources(Me.PrinterComboBox, StringTable.ReadString(43317))
        Me.PrinterComboBox.Name = StringTable.ReadString(43317)
        '
        'PaperSizeComboBox2
        '
        resources.ApplyResources(Me.PaperSizeComboBox2, StringTable.ReadString(43354))
        Me.PaperSizeComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PaperSizeComboBox2.FormattingEnabled = True
        Me.PaperSizeComboBox2.Name = StringTable.ReadString(43354)
        '
        'StatusBarControl
        '
        resources.ApplyResources(Me.StatusBarControl, StringTable.ReadString(43373))
        Me.StatusBarControl.Name = StringTable.ReadString(43373)
        Me.StatusBarControl.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusPanel})
        '
        'StatusPanel
        '
        Me.StatusPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        resources.ApplyResources(Me.StatusPanel, StringTable.ReadString(43386))
        '
        'BrowseButton
        '
        resources.ApplyResources(Me.BrowseButton, StringTable.ReadString(39692))
        Me.BrowseButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BrowseButton.Name = StringTable.ReadString(39692)
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SourceFileDialog
        '
        Me.SourceFileDialog.FileName = StringTable.ReadString(40029)
        '
        'LargeImageList
        '
        Me.LargeImageList.ImageStream = CType(resources.GetObject(StringTable.ReadString(43403)), System.Windows.Forms.ImageListStreamer)
        Me.LargeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.LargeImageList.Images.SetKeyName(0, StringTable.ReadString(32262))
        Me.LargeImageList.Images.SetKeyName(1, StringTable.ReadString(39620))
        Me.LargeImageList.Images.SetKeyName(2, StringTable.ReadString(39602))
        Me.LargeImageList.Images.SetKeyName(3, StringTable.ReadString(43412))
        Me.LargeImageList.Images.SetKeyName(4, StringTable.ReadString(43417))
        Me.LargeImageList.Images.SetKeyName(5, StringTable.ReadString(43438))
        Me.LargeImageList.Images.SetKeyName(6, StringTable.ReadString(43445))
        Me.LargeImageList.Images.SetKeyName(7, StringTable.ReadString(43452))
        Me.LargeImageList.Images.SetKeyName(8, StringTable.ReadString(43459))
        Me.LargeImageList.Images.SetKeyName(9, StringTable.ReadString(43467))
        Me.LargeImageList.Images.SetKeyName(10, StringTable.ReadString(43485))
        Me.LargeImageList.Images.SetKeyName(11, StringTable.ReadString(32334))
        Me.LargeImageList.Images.SetKeyName(12, StringTable.ReadString(43492))
        Me.LargeImageList.Images.SetKeyName(13, StringTable.ReadString(43215))
        Me.LargeImageList.Images.SetKeyName(14, StringTable.ReadString(39651))
        Me.LargeImageList.Images.SetKeyName(15, StringTable.ReadString(43499))
        '
        'CaptionLabel
        '
        resources.ApplyResources(Me.CaptionLabel, StringTable.ReadString(43448))
        Me.CaptionLabel.Name = StringTable.ReadString(43448)
        '
        'GeneralTab
        '
        Me.GeneralTab.Controls.Add(Me.MarginsGroup)
        resources.ApplyResources(Me.GeneralTab, StringTable.ReadString(43469))
        Me.GeneralTab.Name = StringTable.ReadString(43469)
        Me.GeneralTab.UseVisualStyleBackColor = True
        '
        'MarginsGroup
        '
        Me.MarginsGroup.Controls.Add(Me.ColorGroupBox2)
        Me.MarginsGroup.Controls.Add(Me.ShowPreviewCheckBox)
        Me.MarginsGroup.Controls.Add(Me.ShowHeaderCheckBox)
        Me.MarginsGroup.Controls.Add(Me.OrientationGroup)
        Me.MarginsGroup.Controls.Add(Me.ShowFooterCheckBox)
        Me.MarginsGroup.Controls.Add(Me.PrintBackgroundCheckBox)
        resources.ApplyResources(Me.MarginsGroup, StringTable.ReadString(43498))
        Me.MarginsGroup.Name = StringTable.ReadString(43498)
        Me.MarginsGroup.TabStop = False
        '
        'ColorGroupBox2
        '
        resources.ApplyResources(Me.ColorGroupBox2, StringTable.ReadString(43519))
        Me.ColorGroupBox2.Controls.Add(Me.ColorLabel)
        Me.ColorGroupBox2.Controls.Add(Me.GrayscaleCheckBox)
        Me.ColorGroupBox2.ForeColor = System.Drawing.Color.Maroon
        Me.ColorGroupBox2.Name = StringTable.ReadString(43519)
        Me.ColorGroupBox2.TabStop = False
        '
        'ColorLabel
        '
        resources.ApplyResources(Me.ColorLabel, StringTable.ReadString(43548))
        Me.ColorLabel.Name = StringTable.ReadString(43548)
        '
        'GrayscaleCheckBox
        '
        Me.GrayscaleCheckBox.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.GrayscaleCheckBox, StringTable.ReadString(43577))
        Me.GrayscaleCheckBox.Name = StringTable.ReadString(43577)
        Me.GrayscaleCheckBox.UseVisualStyleBackColor = False
        '
        'ShowPreviewCheckBox
        '
        resources.ApplyResources(Me.ShowPreviewCheckBox, StringTable.ReadString(43606))
        Me.ShowPreviewCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.ShowPreviewCheckBox.Name = StringTable.ReadString(43606)
        Me.ShowPreviewCheckBox.UseVisualStyleBackColor = False
        '
        'ShowHeaderCheckBox
        '
        resources.ApplyResources(Me.ShowHeaderCheckBox, StringTable.ReadString(43649))
        Me.ShowHeaderCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.ShowHeaderCheckBox.Name = StringTable.ReadString(43649)
        Me.ShowHeaderCheckBox.UseVisualStyleBackColor = False
        '
        'OrientationGroup
        '
        resources.ApplyResources(Me.OrientationGroup, StringTable.ReadString(43704))
        Me.OrientationGroup.Controls.Add(Me.PortraitRadio)
        Me.OrientationGroup.Controls.Add(Me.LandscapeRadio)
        Me.OrientationGroup.Controls.Add(Me.RadioOptionThird)
        Me.OrientationGroup.Controls.Add(Me.FitRadio)
        Me.OrientationGroup.Controls.Add(Me.ActualSizeRadio)
        Me.OrientationGroup.Name = StringTable.ReadString(43704)
        Me.OrientationGroup.TabStop = False
        '
        'PortraitRadio
        '
        Me.PortraitRadio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PortraitRadio, StringTable.ReadString(43735))
        Me.PortraitRadio.Name = StringTable.ReadString(43735)
        Me.PortraitRadio.UseVisualStyleBackColor = False
        '
        'LandscapeRadio
        '
        Me.LandscapeRadio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.LandscapeRadio, StringTable.ReadString(43778))
        Me.LandscapeRadio.Name = StringTable.ReadString(43778)
        Me.LandscapeRadio.UseVisualStyleBackColor = False
        '
        'RadioOptionThird
        '
        Me.RadioOptionThird.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.RadioOptionThird, StringTable.ReadString(43821))
        Me.RadioOptionThird.Name = StringTable.ReadString(43821)
        Me.RadioOptionThird.UseVisualStyleBackColor = False
        '
        'FitRadio
        '
        Me.FitRadio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.FitRadio, StringTable.ReadString(43862))
        Me.FitRadio.Name = StringTable.ReadString(43862)
        Me.FitRadio.UseVisualStyleBackColor = False
        '
        'ActualSizeRadio
        '
        Me.ActualSizeRadio.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ActualSizeRadio, StringTable.ReadString(43911))
        Me.ActualSizeRadio.Name = StringTable.ReadString(43911)
        Me.ActualSizeRadio.UseVisualStyleBackColor = False
        '
        'ShowFooterCheckBox
        '
        resources.ApplyResources(Me.ShowFooterCheckBox, StringTable.ReadString(43936))
        Me.ShowFooterCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.ShowFooterCheckBox.Checked = True
        Me.ShowFooterCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ShowFooterCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ShowFooterCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ShowFooterCheckBox.Name = StringTable.ReadString(43936)
        Me.ShowFooterCheckBox.UseVisualStyleBackColor = False
        '
        'PrintBackgroundCheckBox
        '
        resources.ApplyResources(Me.PrintBackgroundCheckBox, StringTable.ReadString(43959))
        Me.PrintBackgroundCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.PrintBackgroundCheckBox.Name = StringTable.ReadString(43959)
        Me.PrintBackgroundCheckBox.UseVisualStyleBackColor = False
        '
        'MarginsTab
        '
        Me.MarginsTab.Controls.Add(Me.HeaderGroup)
        resources.ApplyResources(Me.MarginsTab, StringTable.ReadString(44002))
        Me.MarginsTab.Name = StringTable.ReadString(44002)
        Me.MarginsTab.UseVisualStyleBackColor = True
        '
        'HeaderGroup
        '
        Me.HeaderGroup.Controls.Add(Me.DuplexCheckBox)
        Me.HeaderGroup.Controls.Add(Me.HeaderLabel)
        Me.HeaderGroup.Controls.Add(Me.DataPathBox)
        Me.HeaderGroup.Controls.Add(Me.ResetButton)
        resources.ApplyResources(Me.HeaderGroup, StringTable.ReadString(44035))
        Me.HeaderGroup.Name = StringTable.ReadString(44035)
        Me.HeaderGroup.TabStop = False
        '
        'DuplexCheckBox
        '
        resources.ApplyResources(Me.DuplexCheckBox, StringTable.ReadString(44062))
        Me.DuplexCheckBox.Name = StringTable.ReadString(44062)
        Me.DuplexCheckBox.UseVisualStyleBackColor = True
        '
        'HeaderLabel
        '
        resources.ApplyResources(Me.HeaderLabel, StringTable.ReadString(44099))
        Me.HeaderLabel.BackColor = System.Drawing.Color.Transparent
        Me.HeaderLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.HeaderLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.HeaderLabel.Name = StringTable.ReadString(44099)
        '
        'DataPathBox
        '
        Me.DataPathBox.AcceptsReturn = True
        resources.ApplyResources(Me.DataPathBox, StringTable.ReadString(44152))
        Me.DataPathBox.BackColor = System.Drawing.SystemColors.Window
        Me.DataPathBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.DataPathBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DataPathBox.Name = StringTable.ReadString(44152)
        '
        'ResetButton
        '
        resources.ApplyResources(Me.ResetButton, StringTable.ReadString(44193))
        Me.ResetButton.BackColor = System.Drawing.SystemColors.Control
        Me.ResetButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.ResetButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ResetButton.Name = StringTable.ReadString(44193)
        Me.ResetButton.UseVisualStyleBackColor = False
        '
        'FooterTab
        '
        Me.FooterTab.Controls.Add(Me.FooterGroup)
        resources.ApplyResources(Me.FooterTab, StringTable.ReadString(44238))
        Me.FooterTab.Name = StringTable.ReadString(44238)
        Me.FooterTab.UseVisualStyleBackColor = True
        '
        'FooterGroup
        '
        resources.ApplyResources(Me.FooterGroup, StringTable.ReadString(44277))
        Me.FooterGroup.Controls.Add(Me.FooterRichTextBox)
        Me.FooterGroup.Controls.Add(Me.FooterTextBox)
        Me.FooterGroup.Name = StringTable.ReadString(44277)
        Me.FooterGroup.TabStop = False
        '
        'FooterRichTextBox
        '
        resources.ApplyResources(Me.FooterRichTextBox, StringTable.ReadString(44308))
        Me.FooterRichTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.FooterRichTextBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.FooterRichTextBox.ForeColor = System.Drawing.Color.RoyalBlue
        Me.FooterRichTextBox.Name = StringTable.ReadString(44308)
        '
        'FooterTextBox
        '
        resources.ApplyResources(Me.FooterTextBox, StringTable.ReadString(44339))
        Me.FooterTextBox.Name = StringTable.ReadString(44339)
        '
        'HeaderTab
        '
        Me.HeaderTab.Controls.Add(Me.ScaleGroup)
        resources.ApplyResources(Me.HeaderTab, StringTable.ReadString(44370))
        Me.HeaderTab.Name = StringTable.ReadString(44370)
        Me.HeaderTab.UseVisualStyleBackColor = True
        '
        'ScaleGroup
        '
        Me.ScaleGroup.BackColor = System.Drawing.Color.Transparent
        Me.ScaleGroup.Controls.Add(Me.ScaleLabel3)
        Me.ScaleGroup.Controls.Add(Me.AlignmentToolBar)
        Me.ScaleGroup.Controls.Add(Me.PrintButton)
        Me.ScaleGroup.Controls.Add(Me.FilePathTextBox)
        Me.ScaleGroup.Controls.Add(Me.FilePathLabel)
        resources.ApplyResources(Me.ScaleGroup, StringTable.ReadString(44399))
        Me.ScaleGroup.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ScaleGroup.Name = StringTable.ReadString(44399)
        Me.ScaleGroup.TabStop = False
        '
        'ScaleLabel3
        '
        Me.ScaleLabel3.BackColor = System.Drawing.Color.Transparent
        Me.ScaleLabel3.Cursor = System.Windows.Forms.Cursors.Default
        Me.ScaleLabel3.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.ScaleLabel3, StringTable.ReadString(44420))
        Me.ScaleLabel3.Name = StringTable.ReadString(44420)
        '
        'AlignmentToolBar
        '
        resources.ApplyResources(Me.AlignmentToolBar, StringTable.ReadString(44445))
        Me.AlignmentToolBar.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.PrintToolBarButton, Me.PreviewToolBarButton, Me.CloseToolBarButton})
        Me.AlignmentToolBar.ImageList = Me.LargeImageList
        Me.AlignmentToolBar.Name = StringTable.ReadString(44445)
        '
        'PrintToolBarButton
        '
        resources.ApplyResources(Me.PrintToolBarButton, StringTable.ReadString(44468))
        Me.PrintToolBarButton.Name = StringTable.ReadString(44468)
        Me.PrintToolBarButton.Tag = StringTable.ReadString(32442)
        '
        'PreviewToolBarButton
        '
        resources.ApplyResources(Me.PreviewToolBarButton, StringTable.ReadString(44503))
        Me.PreviewToolBarButton.Name = StringTable.ReadString(44503)
        Me.PreviewToolBarButton.Tag = StringTable.ReadString(44542)
        '
        'CloseToolBarButton
        '
        resources.ApplyResources(Me.CloseToolBarButton, StringTable.ReadString(44555))
        Me.CloseToolBarButton.Name = StringTable.ReadString(44555)
        Me.CloseToolBarButton.Tag = StringTable.ReadString(32458)
        '
        'PrintButton
        '
        resources.ApplyResources(Me.PrintButton, StringTable.ReadString(44592))
        Me.PrintButton.BackColor = System.Drawing.SystemColors.Control
        Me.PrintButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.PrintButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PrintButton.Name = StringTable.ReadString(44592)
        Me.PrintButton.UseVisualStyleBackColor = False
        '
        'FilePathTextBox
        '
        Me.FilePathTextBox.AcceptsReturn = True
        resources.ApplyResources(Me.FilePathTextBox, StringTable.ReadString(44641))
        Me.FilePathTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.FilePathTextBox.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.FilePathTextBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FilePathTextBox.Name = StringTable.ReadString(44641)
        '
        'FilePathLabel
        '
        resources.ApplyResources(Me.FilePathLabel, StringTable.ReadString(44692))
        Me.FilePathLabel.BackColor = System.Drawing.Color.Transparent
        Me.FilePathLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.FilePathLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FilePathLabel.Name = StringTable.ReadString(44692)
        '
        'FileTab
        '
        Me.FileTab.Controls.Add(Me.StyleGroupBox)
        resources.ApplyResources(Me.FileTab, StringTable.ReadString(44731))
        Me.FileTab.Name = StringTable.ReadString(44731)
        Me.FileTab.UseVisualStyleBackColor = True
        '
        'StyleGroupBox
        '
        resources.ApplyResources(Me.StyleGroupBox, StringTable.ReadString(44790))
        Me.StyleGroupBox.Controls.Add(Me.BackColorPicker)
        Me.StyleGroupBox.Controls.Add(Me.EnableCheckBox)
        Me.StyleGroupBox.Controls.Add(Me.CloseButton)
        Me.StyleGroupBox.Controls.Add(Me.ScaleNumeric)
        Me.StyleGroupBox.Controls.Add(Me.ScaleLabel)
        Me.StyleGroupBox.Controls.Add(Me.UnitLabel)
        Me.StyleGroupBox.Name = StringTable.ReadString(44790)
        Me.StyleGroupBox.TabStop = False
        '
        'BackColorPicker
        '
        resources.ApplyResources(Me.BackColorPicker, StringTable.ReadString(44837))
        Me.BackColorPicker.Name = StringTable.ReadString(44837)
        '
        'EnableCheckBox
        '
        resources.ApplyResources(Me.EnableCheckBox, StringTable.ReadString(44884))
        Me.EnableCheckBox.Name = StringTable.ReadString(44884)
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'CloseButton
        '
        resources.ApplyResources(Me.CloseButton, StringTable.ReadString(44939))
        Me.CloseButton.Name = StringTable.ReadString(44939)
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'ScaleNumeric
        '
        resources.ApplyResources(Me.ScaleNumeric, StringTable.ReadString(45000))
        Me.ScaleNumeric.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.ScaleNumeric.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.ScaleNumeric.Name = StringTable.ReadString(45000)
        Me.ScaleNumeric.Value = New Decimal(New Integer() {15, 0, 0, 0})
        '
        'ScaleLabel
        '
        resources.ApplyResources(Me.ScaleLabel, StringTable.ReadString(45067))
        Me.ScaleLabel.BackColor = System.Drawing.Color.Transparent
        Me.ScaleLabel.Name = StringTable.ReadString(45067)
        '
        'UnitLabel
        '
        resources.ApplyResources(Me.UnitLabel, StringTable.ReadString(45134))
        Me.UnitLabel.BackColor = System.Drawing.Color.Transparent
        Me.UnitLabel.Name = StringTable.ReadString(45134)
        '
        'PreviewTab
        '
        Me.PreviewTab.Controls.Add(Me.PreviewGroup)
        resources.ApplyResources(Me.PreviewTab, StringTable.ReadString(45201))
        Me.PreviewTab.Name = StringTable.ReadString(45201)
        Me.PreviewTab.UseVisualStyleBackColor = True
        '
        'PreviewGroup
        '
        Me.PreviewGroup.Controls.Add(Me.ForeColorPicker)
        Me.PreviewGroup.Controls.Add(Me.HeaderColorPicker)
        Me.PreviewGroup.Controls.Add(Me.AutoPreviewCheckBox)
        Me.PreviewGroup.Controls.Add(Me.PreviewLabel)
        Me.PreviewGroup.Controls.Add(Me.ZoomLabel)
        Me.PreviewGroup.Controls.Add(Me.ColorTargetBox)
        resources.ApplyResources(Me.PreviewGroup, StringTable.ReadString(45248))
        Me.PreviewGroup.Name = StringTable.ReadString(45248)
        Me.PreviewGroup.TabStop = False
        '
        'ForeColorPicker
        '
        resources.ApplyResources(Me.ForeColorPicker, StringTable.ReadString(45285))
        Me.ForeColorPicker.Name = StringTable.ReadString(45285)
        '
        'HeaderColorPicker
        '
        resources.ApplyResources(Me.HeaderColorPicker, StringTable.ReadString(45330))
        Me.HeaderColorPicker.Name = StringTable.ReadString(45330)
        '
        'AutoPreviewCheckBox
        '
        Me.AutoPreviewCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.AutoPreviewCheckBox.Checked = True
        Me.AutoPreviewCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.AutoPreviewCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.AutoPreviewCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.AutoPreviewCheckBox, StringTable.ReadString(45367))
        Me.AutoPreviewCheckBox.Name = StringTable.ReadString(45367)
        Me.AutoPreviewCheckBox.UseVisualStyleBackColor = False
        '
        'PreviewLabel
        '
        resources.ApplyResources(Me.PreviewLabel, StringTable.ReadString(45406))
        Me.PreviewLabel.BackColor = System.Drawing.Color.Transparent
        Me.PreviewLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PreviewLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PreviewLabel.Name = StringTable.ReadString(45406)
        '
        'ZoomLabel
        '
        resources.ApplyResources(Me.ZoomLabel, StringTable.ReadString(45431))
        Me.ZoomLabel.BackColor = System.Drawing.Color.Transparent
        Me.ZoomLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ZoomLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ZoomLabel.Name = StringTable.ReadString(45431)
        '
        'ColorTargetBox
        '
        Me.ColorTargetBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorTargetBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorTargetBox.FormattingEnabled = True
        resources.ApplyResources(Me.ColorTargetBox, StringTable.ReadString(45456))
        Me.ColorTargetBox.Name = StringTable.ReadString(45456)
        '
        'ZoomTab
        '
        Me.ZoomTab.Controls.Add(Me.ZoomGroup)
        resources.ApplyResources(Me.ZoomTab, StringTable.ReadString(45493))
        Me.ZoomTab.Name = StringTable.ReadString(45493)
        Me.ZoomTab.UseVisualStyleBackColor = True
        '
        'ZoomGroup
        '
        Me.ZoomGroup.Controls.Add(Me.FitWidthCheckBox)
        Me.ZoomGroup.Controls.Add(Me.PageLabel)
        Me.ZoomGroup.Controls.Add(Me.OkButton)
        Me.ZoomGroup.Controls.Add(Me.HeaderInput)
        resources.ApplyResources(Me.ZoomGroup, StringTable.ReadString(45528))
        Me.ZoomGroup.Name = StringTable.ReadString(45528)
        Me.ZoomGroup.TabStop = False
        '
        'FitWidthCheckBox
        '
        resources.ApplyResources(Me.FitWidthCheckBox, StringTable.ReadString(45555))
        Me.FitWidthCheckBox.Name = StringTable.ReadString(45555)
        Me.FitWidthCheckBox.UseVisualStyleBackColor = True
        '
        'PageLabel
        '
        resources.ApplyResources(Me.PageLabel, StringTable.ReadString(45594))
        Me.PageLabel.BackColor = System.Drawing.Color.Transparent
        Me.PageLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PageLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PageLabel.Name = StringTable.ReadString(45594)
        '
        'OkButton
        '
        resources.ApplyResources(Me.OkButton, StringTable.ReadString(45637))
        Me.OkButton.BackColor = System.Drawing.SystemColors.Control
        Me.OkButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.OkButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OkButton.Name = StringTable.ReadString(45637)
        Me.OkButton.UseVisualStyleBackColor = False
        '
        'HeaderInput
        '
        Me.HeaderInput.AcceptsReturn = True
        resources.ApplyResources(Me.HeaderInput, StringTable.ReadString(45680))
        Me.HeaderInput.BackColor = System.Drawing.SystemColors.Window
        Me.HeaderInput.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.HeaderInput.ForeColor = System.Drawing.SystemColors.WindowText
        Me.HeaderInput.Name = StringTable.ReadString(45680)
        '
        'PageRangeTab
        '
        Me.PageRangeTab.Controls.Add(Me.PageRangeGroup)
        resources.ApplyResources(Me.PageRangeTab, StringTable.ReadString(45723))
        Me.PageRangeTab.Name = StringTable.ReadString(45723)
        Me.PageRangeTab.UseVisualStyleBackColor = True
        '
        'PageRangeGroup
        '
        Me.PageRangeGroup.Controls.Add(Me.OptionCheckBox)
        Me.PageRangeGroup.Controls.Add(Me.GrayscaleRadio)
        Me.PageRangeGroup.Controls.Add(Me.PageRangeLabel)
        Me.PageRangeGroup.Controls.Add(Me.AllPagesRadio)
        Me.PageRangeGroup.Controls.Add(Me.MonochromeRadio)
        Me.PageRangeGroup.Controls.Add(Me.ElementList)
        Me.PageRangeGroup.Controls.Add(Me.ColorGroupBox3)
        resources.ApplyResources(Me.PageRangeGroup, StringTable.ReadString(45754))
        Me.PageRangeGroup.Name = StringTable.ReadString(45754)
        Me.PageRangeGroup.TabStop = False
        '
        'OptionCheckBox
        '
        resources.ApplyResources(Me.OptionCheckBox, StringTable.ReadString(45777))
        Me.OptionCheckBox.Name = StringTable.ReadString(45777)
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        '
        'GrayscaleRadio
        '
        resources.ApplyResources(Me.GrayscaleRadio, StringTable.ReadString(45858))
        Me.GrayscaleRadio.BackColor = System.Drawing.Color.Transparent
        Me.GrayscaleRadio.Name = StringTable.ReadString(45858)
        Me.GrayscaleRadio.UseVisualStyleBackColor = False
        '
        'PageRangeLabel
        '
        resources.ApplyResources(Me.PageRangeLabel, StringTable.ReadString(45899))
        Me.PageRangeLabel.BackColor = System.Drawing.Color.Transparent
        Me.PageRangeLabel.Name = StringTable.ReadString(45899)
        '
        'AllPagesRadio
        '
        resources.ApplyResources(Me.AllPagesRadio, StringTable.ReadString(45926))
        Me.AllPagesRadio.BackColor = System.Drawing.Color.Transparent
        Me.AllPagesRadio.Name = StringTable.ReadString(45926)
        Me.AllPagesRadio.UseVisualStyleBackColor = False
        '
        'MonochromeRadio
        '
        resources.ApplyResources(Me.MonochromeRadio, StringTable.ReadString(45957))
        Me.MonochromeRadio.BackColor = System.Drawing.Color.Transparent
        Me.MonochromeRadio.Name = StringTable.ReadString(45957)
        Me.MonochromeRadio.UseVisualStyleBackColor = False
        '
        'ElementList
        '
        resources.ApplyResources(Me.ElementList, StringTable.ReadString(45988))
        Me.ElementList.FormattingEnabled = True
        Me.ElementList.Name = StringTable.ReadString(45988)
        '
        'ColorGroupBox3
        '
        resources.ApplyResources(Me.ColorGroupBox3, StringTable.ReadString(46015))
        Me.ColorGroupBox3.Controls.Add(Me.ElementColorPicker)
        Me.ColorGroupBox3.Controls.Add(Me.TitleLabel)
        Me.ColorGroupBox3.Controls.Add(Me.SubtitleLabel)
        Me.ColorGroupBox3.Controls.Add(Me.ColorLevelCombo)
        Me.ColorGroupBox3.Name = StringTable.ReadString(46015)
        Me.ColorGroupBox3.TabStop = False
        '
        'ElementColorPicker
        '
        resources.ApplyResources(Me.ElementColorPicker, StringTable.ReadString(46064))
        Me.ElementColorPicker.Name = StringTable.ReadString(46064)
        '
        'TitleLabel
        '
        resources.ApplyResources(Me.TitleLabel, StringTable.ReadString(46093))
        Me.TitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.TitleLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.TitleLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.TitleLabel.Name = StringTable.ReadString(46093)
        '
        'SubtitleLabel
        '
        resources.ApplyResources(Me.SubtitleLabel, StringTable.ReadString(46124))
        Me.SubtitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.SubtitleLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.SubtitleLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SubtitleLabel.Name = StringTable.ReadString(46124)
        '
        'ColorLevelCombo
        '
        Me.ColorLevelCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ColorLevelCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorLevelCombo.FormattingEnabled = True
        resources.ApplyResources(Me.ColorLevelCombo, StringTable.ReadString(46157))
        Me.ColorLevelCombo.Name = StringTable.ReadString(46157)
        '
        'GeneralTabPage
        '
        Me.GeneralTabPage.Controls.Add(Me.FilterGroupBox)
        resources.ApplyResources(Me.GeneralTabPage, StringTable.ReadString(46188))
        Me.GeneralTabPage.Name = StringTable.ReadString(46188)
        Me.GeneralTabPage.UseVisualStyleBackColor = True
        '
        'FilterGroupBox
        '
        Me.FilterGroupBox.Controls.Add(Me.LineSpacingInput)
        Me.FilterGroupBox.Controls.Add(Me.QualityLabel)
        Me.FilterGroupBox.Controls.Add(Me.IncludeHeadersCheckBox)
        Me.FilterGroupBox.Controls.Add(Me.RangeGroupBox)
        resources.ApplyResources(Me.FilterGroupBox, StringTable.ReadString(46227))
        Me.FilterGroupBox.Name = StringTable.ReadString(46227)
        Me.FilterGroupBox.TabStop = False
        '
        'LineSpacingInput
        '
        resources.ApplyResources(Me.LineSpacingInput, StringTable.ReadString(46256))
        Me.LineSpacingInput.Name = StringTable.ReadString(46256)
        '
        'QualityLabel
        '
        resources.ApplyResources(Me.QualityLabel, StringTable.ReadString(46291))
        Me.QualityLabel.BackColor = System.Drawing.Color.Transparent
        Me.QualityLabel.Name = StringTable.ReadString(46291)
        '
        'IncludeHeadersCheckBox
        '
        Me.IncludeHeadersCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.IncludeHeadersCheckBox.Checked = True
        Me.IncludeHeadersCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.IncludeHeadersCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.IncludeHeadersCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.IncludeHeadersCheckBox, StringTable.ReadString(46322))
        Me.IncludeHeadersCheckBox.Name = StringTable.ReadString(46322)
        Me.IncludeHeadersCheckBox.UseVisualStyleBackColor = False
        '
        'RangeGroupBox
        '
        resources.ApplyResources(Me.RangeGroupBox, StringTable.ReadString(46361))
        Me.RangeGroupBox.Controls.Add(Me.AllPagesRadioButton)
        Me.RangeGroupBox.Controls.Add(Me.CurrentPageRadioButton)
        Me.RangeGroupBox.Controls.Add(Me.CustomRangeRadioButton)
        Me.RangeGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.RangeGroupBox.Name = StringTable.ReadString(46361)
        Me.RangeGroupBox.TabStop = False
        '
        'AllPagesRadioButton
        '
        Me.AllPagesRadioButton.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.AllPagesRadioButton, StringTable.ReadString(46400))
        Me.AllPagesRadioButton.Name = StringTable.ReadString(46400)
        Me.AllPagesRadioButton.UseVisualStyleBackColor = False
        '
        'CurrentPageRadioButton
        '
        Me.CurrentPageRadioButton.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.CurrentPageRadioButton, StringTable.ReadString(46475))
        Me.CurrentPageRadioButton.Name = StringTable.ReadString(46475)
        Me.CurrentPageRadioButton.UseVisualStyleBackColor = False
        '
        'CustomRangeRadioButton
        '
        Me.CustomRangeRadioButton.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.CustomRangeRadioButton, StringTable.ReadString(46546))
        Me.CustomRangeRadioButton.Name = StringTable.ReadString(46546)
        Me.CustomRangeRadioButton.UseVisualStyleBackColor = False
        '
        'AdvancedTabPage
        '
        Me.AdvancedTabPage.Controls.Add(Me.ColorGroupBox)
        Me.AdvancedTabPage.Controls.Add(Me.BottomMarginUpDown)
        Me.AdvancedTabPage.Controls.Add(Me.RightMarginInput)
        Me.AdvancedTabPage.Controls.Add(Me.PointSizeNumeric)
        Me.AdvancedTabPage.Controls.Add(Me.BottomMarginInput)
        Me.AdvancedTabPage.Controls.Add(Me.VersionLabel)
        Me.AdvancedTabPage.Controls.Add(Me.ColorNameCombo)
        Me.AdvancedTabPage.Controls.Add(Me.ZoomGroupBox)
        Me.AdvancedTabPage.Controls.Add(Me.HintLabel)
        Me.AdvancedTabPage.Controls.Add(Me.WarningLabel)
        Me.AdvancedTabPage.Controls.Add(Me.ErrorLabel)
        Me.AdvancedTabPage.Controls.Add(Me.FontGroupBox)
        Me.AdvancedTabPage.Controls.Add(Me.FontLabel)
        resources.ApplyResources(Me.AdvancedTabPage, StringTable.ReadString(46595))
        Me.AdvancedTabPage.Name = StringTable.ReadString(46595)
        Me.AdvancedTabPage.UseVisualStyleBackColor = True
        '
        'ColorGroupBox
        '
        resources.ApplyResources(Me.ColorGroupBox, StringTable.ReadString(46630))
        Me.ColorGroupBox.Controls.Add(Me.UseCustomFontCheckBox)
        Me.ColorGroupBox.Controls.Add(Me.UseDefaultFontCheckBox)
        Me.ColorGroupBox.Name = StringTable.ReadString(46630)
        Me.ColorGroupBox.TabStop = False
        '
        'UseCustomFontCheckBox
        '
        resources.ApplyResources(Me.UseCustomFontCheckBox, StringTable.ReadString(46667))
        Me.UseCustomFontCheckBox.Name = StringTable.ReadString(46667)
        Me.UseCustomFontCheckBox.UseVisualStyleBackColor = True
        '
        'UseDefaultFontCheckBox
        '
        resources.ApplyResources(Me.UseDefaultFontCheckBox, StringTable.ReadString(46718))
        Me.UseDefaultFontCheckBox.Name = StringTable.ReadString(46718)
        Me.UseDefaultFontCheckBox.UseVisualStyleBackColor = True
        '
        'BottomMarginUpDown
        '
        Me.BottomMarginUpDown.DecimalPlaces = 2
        resources.ApplyResources(Me.BottomMarginUpDown, StringTable.ReadString(46775))
        Me.BottomMarginUpDown.Name = StringTable.ReadString(46775)
        Me.BottomMarginUpDown.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'RightMarginInput
        '
        Me.RightMarginInput.DecimalPlaces = 2
        resources.ApplyResources(Me.RightMarginInput, StringTable.ReadString(46804))
        Me.RightMarginInput.Name = StringTable.ReadString(46804)
        Me.RightMarginInput.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'PointSizeNumeric
        '
        Me.PointSizeNumeric.DecimalPlaces = 2
        resources.ApplyResources(Me.PointSizeNumeric, StringTable.ReadString(46831))
        Me.PointSizeNumeric.Name = StringTable.ReadString(46831)
        Me.PointSizeNumeric.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'BottomMarginInput
        '
        Me.BottomMarginInput.DecimalPlaces = 2
        resources.ApplyResources(Me.BottomMarginInput, StringTable.ReadString(46862))
        Me.BottomMarginInput.Name = StringTable.ReadString(46862)
        Me.BottomMarginInput.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'VersionLabel
        '
        resources.ApplyResources(Me.VersionLabel, StringTable.ReadString(46887))
        Me.VersionLabel.BackColor = System.Drawing.Color.Transparent
        Me.VersionLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.VersionLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.VersionLabel.Name = StringTable.ReadString(46887)
        '
        'ColorNameCombo
        '
        Me.ColorNameCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorNameCombo.FormattingEnabled = True
        resources.ApplyResources(Me.ColorNameCombo, StringTable.ReadString(46912))
        Me.ColorNameCombo.Name = StringTable.ReadString(46912)
        Me.ColorNameCombo.Sorted = True
        '
        'ZoomGroupBox
        '
        resources.ApplyResources(Me.ZoomGroupBox, StringTable.ReadString(46949))
        Me.ZoomGroupBox.Controls.Add(Me.FitToWidthRadioButton)
        Me.ZoomGroupBox.Controls.Add(Me.ActualSizeRadioButton)
        Me.ZoomGroupBox.Controls.Add(Me.LogoPictureBox)
        Me.ZoomGroupBox.Controls.Add(Me.PreviewPictureBox)
        Me.ZoomGroupBox.Name = StringTable.ReadString(46949)
        Me.ZoomGroupBox.TabStop = False
        '
        'FitToWidthRadioButton
        '
        Me.FitToWidthRadioButton.BackColor = System.Drawing.Color.Transparent
        Me.FitToWidthRadioButton.CausesValidation = False
        Me.FitToWidthRadioButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.FitToWidthRadioButton.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.FitToWidthRadioButton, StringTable.ReadString(46978))
        Me.FitToWidthRadioButton.Name = StringTable.ReadString(46978)
        Me.FitToWidthRadioButton.UseVisualStyleBackColor = False
        '
        'ActualSizeRadioButton
        '
        Me.ActualSizeRadioButton.BackColor = System.Drawing.Color.Transparent
        Me.ActualSizeRadioButton.CausesValidation = False
        Me.ActualSizeRadioButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.ActualSizeRadioButton.ForeColor = System.Drawing.SystemColors.ControlText
        resources.ApplyResources(Me.ActualSizeRadioButton, StringTable.ReadString(47023))
        Me.ActualSizeRadioButton.Name = StringTable.ReadString(47023)
        Me.ActualSizeRadioButton.UseVisualStyleBackColor = False
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.LogoPictureBox, StringTable.ReadString(47070))
        Me.LogoPictureBox.Name = StringTable.ReadString(47070)
        Me.LogoPictureBox.TabStop = False
        '
        'PreviewPictureBox
        '
        Me.PreviewPictureBox.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.PreviewPictureBox, StringTable.ReadString(47115))
        Me.PreviewPictureBox.Name = StringTable.ReadString(47115)
        Me.PreviewPictureBox.TabStop = False
        '
        'HintLabel
        '
        Me.HintLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.HintLabel, StringTable.ReadString(47162))
        Me.HintLabel.Name = StringTable.ReadString(47162)
        '
        'WarningLabel
        '
        Me.WarningLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.WarningLabel, StringTable.ReadString(47193))
        Me.WarningLabel.Name = StringTable.ReadString(47193)
        '
        'ErrorLabel
        '
        Me.ErrorLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.ErrorLabel, StringTable.ReadString(47220))
        Me.ErrorLabel.Name = StringTable.ReadString(47220)
        '
        'FontGroupBox
        '
        Me.FontGroupBox.Controls.Add(Me.FontComboBox)
        resources.ApplyResources(Me.FontGroupBox, StringTable.ReadString(47249))
        Me.FontGroupBox.Name = StringTable.ReadString(47249)
        Me.FontGroupBox.TabStop = False
        '
        'FontComboBox
        '
        resources.ApplyResources(Me.FontComboBox, StringTable.ReadString(47274))
        Me.FontComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.FontComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.FontComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FontComboBox.FormattingEnabled = True
        Me.FontComboBox.Name = StringTable.ReadString(47274)
        '
        'FontLabel
        '
        Me.FontLabel.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.FontLabel, StringTable.ReadString(47301))
        Me.FontLabel.Name = StringTable.ReadString(47301)
        '
        'PreviewTabPage
        '
        Me.PreviewTabPage.Controls.Add(Me.MarginsGroupBox)
        Me.PreviewTabPage.Controls.Add(Me.OrientationGroupBox)
        resources.ApplyResources(Me.PreviewTabPage, StringTable.ReadString(47326))
        Me.PreviewTabPage.Name = StringTable.ReadString(47326)
        Me.PreviewTabPage.UseVisualStyleBackColor = True
        '
        'MarginsGroupBox
        '
        Me.MarginsGroupBox.BackColor = System.Drawing.Color.Transparent
        Me.MarginsGroupBox.Controls.Add(Me.CenterComboBox)
        Me.MarginsGroupBox.Controls.Add(Me.DuplexComboBox)
        Me.MarginsGroupBox.Controls.Add(Me.CollationComboBox)
        Me.MarginsGroupBox.Controls.Add(Me.DuplexLabel)
        Me.MarginsGroupBox.Controls.Add(Me.CollationLabel)
        Me.MarginsGroupBox.Controls.Add(Me.CopiesLabel)
        resources.ApplyResources(Me.MarginsGroupBox, StringTable.ReadString(47365))
        Me.MarginsGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MarginsGroupBox.Name = StringTable.ReadString(47365)
        Me.MarginsGroupBox.TabStop = False
        '
        'CenterComboBox
        '
        resources.ApplyResources(Me.CenterComboBox, StringTable.ReadString(47384))
        Me.CenterComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.CenterComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.CenterComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CenterComboBox.FormattingEnabled = True
        Me.CenterComboBox.Name = StringTable.ReadString(47384)
        '
        'DuplexComboBox
        '
        resources.ApplyResources(Me.DuplexComboBox, StringTable.ReadString(47415))
        Me.DuplexComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.DuplexComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.DuplexComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DuplexComboBox.FormattingEnabled = True
        Me.DuplexComboBox.Name = StringTable.ReadString(47415)
        Me.DuplexComboBox.Sorted = True
        '
        'CollationComboBox
        '
        resources.ApplyResources(Me.CollationComboBox, StringTable.ReadString(47444))
        Me.CollationComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.CollationComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.CollationComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.CollationComboBox.FormattingEnabled = True
        Me.CollationComboBox.Name = StringTable.ReadString(47444)
        Me.CollationComboBox.Sorted = True
        '
        'DuplexLabel
        '
        Me.DuplexLabel.BackColor = System.Drawing.Color.Transparent
        Me.DuplexLabel.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.DuplexLabel, StringTable.ReadString(47471))
        Me.DuplexLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DuplexLabel.Name = StringTable.ReadString(47471)
        '
        'CollationLabel
        '
        Me.CollationLabel.BackColor = System.Drawing.Color.Transparent
        Me.CollationLabel.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.CollationLabel, StringTable.ReadString(47500))
        Me.CollationLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CollationLabel.Name = StringTable.ReadString(47500)
        '
        'CopiesLabel
        '
        Me.CopiesLabel.BackColor = System.Drawing.Color.Transparent
        Me.CopiesLabel.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.CopiesLabel, StringTable.ReadString(47531))
        Me.CopiesLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CopiesLabel.Name = StringTable.ReadString(47531)
        '
        'OrientationGroupBox
        '
        resources.ApplyResources(Me.OrientationGroupBox, StringTable.ReadString(47558))
        Me.OrientationGroupBox.BackColor = System.Drawing.Color.Transparent
        Me.OrientationGroupBox.Controls.Add(Me.PaperSizeComboBox)
        Me.OrientationGroupBox.Controls.Add(Me.ScaleComboBox)
        Me.OrientationGroupBox.Controls.Add(Me.DpiComboBox)
        Me.OrientationGroupBox.Controls.Add(Me.ScaleLabel2)
        Me.OrientationGroupBox.Controls.Add(Me.PaperSizeLabel)
        Me.OrientationGroupBox.Controls.Add(Me.MarginLabel)
        Me.OrientationGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.OrientationGroupBox.Name = StringTable.ReadString(47558)
        Me.OrientationGroupBox.TabStop = False
        '
        'PaperSizeComboBox
        '
        resources.ApplyResources(Me.PaperSizeComboBox, StringTable.ReadString(47577))
        Me.PaperSizeComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.PaperSizeComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.PaperSizeComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.PaperSizeComboBox.FormattingEnabled = True
        Me.PaperSizeComboBox.Name = StringTable.ReadString(47577)
        Me.PaperSizeComboBox.Sorted = True
        '
        'ScaleComboBox
        '
        resources.ApplyResources(Me.ScaleComboBox, StringTable.ReadString(47608))
        Me.ScaleComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.ScaleComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ScaleComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ScaleComboBox.FormattingEnabled = True
        Me.ScaleComboBox.Name = StringTable.ReadString(47608)
        Me.ScaleComboBox.Sorted = True
        '
        'DpiComboBox
        '
        resources.ApplyResources(Me.DpiComboBox, StringTable.ReadString(47635))
        Me.DpiComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.DpiComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.DpiComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.DpiComboBox.FormattingEnabled = True
        Me.DpiComboBox.Name = StringTable.ReadString(47635)
        Me.DpiComboBox.Sorted = True
        '
        'ScaleLabel2
        '
        Me.ScaleLabel2.BackColor = System.Drawing.Color.Transparent
        Me.ScaleLabel2.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.ScaleLabel2, StringTable.ReadString(47664))
        Me.ScaleLabel2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ScaleLabel2.Name = StringTable.ReadString(47664)
        '
        'PaperSizeLabel
        '
        Me.PaperSizeLabel.BackColor = System.Drawing.Color.Transparent
        Me.PaperSizeLabel.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.PaperSizeLabel, StringTable.ReadString(47695))
        Me.PaperSizeLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PaperSizeLabel.Name = StringTable.ReadString(47695)
        '
        'MarginLabel
        '
        Me.MarginLabel.BackColor = System.Drawing.Color.Transparent
        Me.MarginLabel.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.MarginLabel, StringTable.ReadString(47722))
        Me.MarginLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.MarginLabel.Name = StringTable.ReadString(47722)
        '
        'ExportTabPage
        '
        Me.ExportTabPage.Controls.Add(Me.DestinationGroupBox)
        resources.ApplyResources(Me.ExportTabPage, StringTable.ReadString(47751))
        Me.ExportTabPage.Name = StringTable.ReadString(47751)
        Me.ExportTabPage.UseVisualStyleBackColor = True
        '
        'DestinationGroupBox
        '
        Me.DestinationGroupBox.BackColor = System.Drawing.Color.Transparent
        Me.DestinationGroupBox.Controls.Add(Me.FontOptionsPanel)
        Me.DestinationGroupBox.Controls.Add(Me.SampleLabel)
        Me.DestinationGroupBox.Controls.Add(Me.ColorUsingCombo)
        Me.DestinationGroupBox.Controls.Add(Me.ColorLabel2)
        Me.DestinationGroupBox.Controls.Add(Me.EmbedFontsCheckBox)
        Me.DestinationGroupBox.Controls.Add(Me.FontItemList)
        Me.DestinationGroupBox.Controls.Add(Me.ProgressLabel)
        resources.ApplyResources(Me.DestinationGroupBox, StringTable.ReadString(47776))
        Me.DestinationGroupBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.DestinationGroupBox.Name = StringTable.ReadString(47776)
        Me.DestinationGroupBox.TabStop = False
        '
        'FontOptionsPanel
        '
        Me.FontOptionsPanel.Controls.Add(Me.FontSizeBox)
        Me.FontOptionsPanel.Controls.Add(Me.StatusLabel)
        Me.FontOptionsPanel.Controls.Add(Me.BackgroundColorPicker)
        Me.FontOptionsPanel.Controls.Add(Me.PagesLabel)
        Me.FontOptionsPanel.Controls.Add(Me.BorderColorPicker)
        Me.FontOptionsPanel.Controls.Add(Me.EncodingComboBox)
        Me.FontOptionsPanel.Controls.Add(Me.FileNameLabel)
        Me.FontOptionsPanel.Controls.Add(Me.DestinationLabel)
        Me.FontOptionsPanel.Controls.Add(Me.BoldCheck)
        resources.ApplyResources(Me.FontOptionsPanel, StringTable.ReadString(47793))
        Me.FontOptionsPanel.Name = StringTable.ReadString(47793)
        '
        'FontSizeBox
        '
        Me.FontSizeBox.BackColor = System.Drawing.SystemColors.Window
        Me.FontSizeBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.FontSizeBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.FontSizeBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FontSizeBox.FormattingEnabled = True
        resources.ApplyResources(Me.FontSizeBox, StringTable.ReadString(47850))
        Me.FontSizeBox.Name = StringTable.ReadString(47850)
        '
        'StatusLabel
        '
        resources.ApplyResources(Me.StatusLabel, StringTable.ReadString(47873))
        Me.StatusLabel.BackColor = System.Drawing.Color.Transparent
        Me.StatusLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StatusLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StatusLabel.Name = StringTable.ReadString(47873)
        '
        'BackgroundColorPicker
        '
        resources.ApplyResources(Me.BackgroundColorPicker, StringTable.ReadString(47888))
        Me.BackgroundColorPicker.Name = StringTable.ReadString(47888)
        '
        'PagesLabel
        '
        resources.ApplyResources(Me.PagesLabel, StringTable.ReadString(47923))
        Me.PagesLabel.BackColor = System.Drawing.Color.Transparent
        Me.PagesLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.PagesLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.PagesLabel.Name = StringTable.ReadString(47923)
        '
        'BorderColorPicker
        '
        resources.ApplyResources(Me.BorderColorPicker, StringTable.ReadString(47938))
        Me.BorderColorPicker.Name = StringTable.ReadString(47938)
        '
        'EncodingComboBox
        '
        resources.ApplyResources(Me.EncodingComboBox, StringTable.ReadString(47973))
        Me.EncodingComboBox.BackColor = System.Drawing.SystemColors.Window
        Me.EncodingComboBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.EncodingComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.EncodingComboBox.ForeColor = System.Drawing.SystemColors.WindowText
        Me.EncodingComboBox.FormattingEnabled = True
        Me.EncodingComboBox.Name = StringTable.ReadString(47973)
        Me.EncodingComboBox.Sorted = True
        '
        'FileNameLabel
        '
        resources.ApplyResources(Me.FileNameLabel, StringTable.ReadString(47996))
        Me.FileNameLabel.BackColor = System.Drawing.Color.Transparent
        Me.FileNameLabel.Name = StringTable.ReadString(47996)
        '
        'DestinationLabel
        '
        resources.ApplyResources(Me.DestinationLabel, StringTable.ReadString(48031))
        Me.DestinationLabel.BackColor = System.Drawing.Color.Transparent
        Me.DestinationLabel.Name = StringTable.ReadString(48031)
        '
        'BoldCheck
        '
        resources.ApplyResources(Me.BoldCheck, StringTable.ReadString(48066))
        Me.BoldCheck.Name = StringTable.ReadString(48066)
        Me.BoldCheck.UseVisualStyleBackColor = True
        '
        'SampleLabel
        '
        resources.ApplyResources(Me.SampleLabel, StringTable.ReadString(48089))
        Me.SampleLabel.BackColor = System.Drawing.Color.Transparent
        Me.SampleLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.SampleLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.SampleLabel.Name = StringTable.ReadString(48089)
        '
        'ColorUsingCombo
        '
        Me.ColorUsingCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ColorUsingCombo.FormattingEnabled = True
        resources.ApplyResources(Me.ColorUsingCombo, StringTable.ReadString(48116))
        Me.ColorUsingCombo.Name = StringTable.ReadString(48116)
        '
        'ColorLabel2
        '
        Me.ColorLabel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        resources.ApplyResources(Me.ColorLabel2, StringTable.ReadString(48143))
        Me.ColorLabel2.Name = StringTable.ReadString(48143)
        '
        'EmbedFontsCheckBox
        '
        resources.ApplyResources(Me.EmbedFontsCheckBox, StringTable.ReadString(48170))
        Me.EmbedFontsCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.EmbedFontsCheckBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.EmbedFontsCheckBox.ForeColor = System.Drawing.SystemColors.ControlText
        Me.EmbedFontsCheckBox.Name = StringTable.ReadString(48170)
        Me.EmbedFontsCheckBox.UseVisualStyleBackColor = False
        '
        'FontItemList
        '
        resources.ApplyResources(Me.FontItemList, StringTable.ReadString(48213))
        Me.FontItemList.BackColor = System.Drawing.SystemColors.Window
        Me.FontItemList.Cursor = System.Windows.Forms.Cursors.Default
        Me.FontItemList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.FontItemList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.FontItemList.FormattingEnabled = True
        Me.FontItemList.Name = StringTable.ReadString(48213)
        '
        'ProgressLabel
        '
        resources.ApplyResources(Me.ProgressLabel, StringTable.ReadString(48234))
        Me.ProgressLabel.BackColor = System.Drawing.Color.Transparent
        Me.ProgressLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.ProgressLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ProgressLabel.Name = StringTable.ReadString(48234)
        '
        'MainTabControl
        '
        resources.ApplyResources(Me.MainTabControl, StringTable.ReadString(48257))
        Me.MainTabControl.Controls.Add(Me.ExportTabPage)
        Me.MainTabControl.Controls.Add(Me.PreviewTabPage)
        Me.MainTabControl.Controls.Add(Me.AdvancedTabPage)
        Me.MainTabControl.Controls.Add(Me.GeneralTabPage)
        Me.MainTabControl.Controls.Add(Me.PageRangeTab)
        Me.MainTabControl.Controls.Add(Me.ZoomTab)
        Me.MainTabControl.Controls.Add(Me.PreviewTab)
        Me.MainTabControl.Controls.Add(Me.FileTab)
        Me.MainTabControl.Controls.Add(Me.HeaderTab)
        Me.MainTabControl.Controls.Add(Me.FooterTab)
        Me.MainTabControl.Controls.Add(Me.MarginsTab)
        Me.MainTabControl.Controls.Add(Me.GeneralTab)
        Me.MainTabControl.Controls.Add(Me.FontTab)
        Me.MainTabControl.Name = StringTable.ReadString(48257)
        Me.MainTabControl.SelectedIndex = 1
        Me.MainTabControl.SizeMode = System.Windows.Forms.TabSizeMode.FillToRight
        '
        'FontTab
        '
        Me.FontTab.Controls.Add(Me.MarginGroupBox)
        resources.ApplyResources(Me.FontTab, StringTable.ReadString(48270))
        Me.FontTab.Name = StringTable.ReadString(48270)
        Me.FontTab.UseVisualStyleBackColor = True
        '
        'MarginGroupBox
        '
        Me.MarginGroupBox.Controls.Add(Me.ItalicCheckBox)
        Me.MarginGroupBox.Controls.Add(Me.UnderlineCheckBox)
        Me.MarginGroupBox.Controls.Add(Me.StrikeoutCheckBox)
        Me.MarginGroupBox.Controls.Add(Me.BoldCheckBox)
        resources.ApplyResources(Me.MarginGroupBox, StringTable.ReadString(48291))
        Me.MarginGroupBox.Name = StringTable.ReadString(48291)
        Me.MarginGroupBox.TabStop = False
        '
        'ItalicCheckBox
        '
        resources.ApplyResources(Me.ItalicCheckBox, StringTable.ReadString(48304))
        Me.ItalicCheckBox.Name = StringTable.ReadString(48304)
        Me.ItalicCheckBox.UseVisualStyleBackColor = True
        '
        'UnderlineCheckBox
        '
        resources.ApplyResources(Me.UnderlineCheckBox, StringTable.ReadString(48369))
        Me.UnderlineCheckBox.Name = StringTable.ReadString(48369)
        Me.UnderlineCheckBox.UseVisualStyleBackColor = True
        '
        'StrikeoutCheckBox
        '
        resources.ApplyResources(Me.StrikeoutCheckBox, StringTable.ReadString(48414))
        Me.StrikeoutCheckBox.Name = StringTable.ReadString(48414)
        Me.StrikeoutCheckBox.UseVisualStyleBackColor = True
        '
        'BoldCheckBox
        '
        resources.ApplyResources(Me.BoldCheckBox, StringTable.ReadString(48465))
        Me.BoldCheckBox.Name = StringTable.ReadString(48465)
        Me.BoldCheckBox.UseVisualStyleBackColor = True
        '
        'BrowseButton2
        '
        resources.ApplyResources(Me.BrowseButton2, StringTable.ReadString(48490))
        Me.BrowseButton2.ImageList = Me.ThumbnailImageList
        Me.BrowseButton2.Name = StringTable.ReadString(48490)
        '
        'ThumbnailImageList
        '
        Me.ThumbnailImageList.ImageStream = CType(resources.GetObject(StringTable.ReadString(48519)), System.Windows.Forms.ImageListStreamer)
        Me.ThumbnailImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ThumbnailImageList.Images.SetKeyName(0, StringTable.ReadString(48392))
        Me.ThumbnailImageList.Images.SetKeyName(1, StringTable.ReadString(48583))
        Me.ThumbnailImageList.Images.SetKeyName(2, StringTable.ReadString(48387))
        Me.ThumbnailImageList.Images.SetKeyName(3, StringTable.ReadString(48506))
        Me.ThumbnailImageList.Images.SetKeyName(4, StringTable.ReadString(48399))
        Me.ThumbnailImageList.Images.SetKeyName(5, StringTable.ReadString(43215))
        '
        'SaveButton
        '
        resources.ApplyResources(Me.SaveButton, StringTable.ReadString(48576))
        Me.SaveButton.ImageList = Me.ThumbnailImageList
        Me.SaveButton.Name = StringTable.ReadString(48576)
        '
        'NoteLabel
        '
        resources.ApplyResources(Me.NoteLabel, StringTable.ReadString(48605))
        Me.NoteLabel.BackColor = System.Drawing.Color.Transparent
        Me.NoteLabel.Name = StringTable.ReadString(48605)
        '
        'OptionsSplitter
        '
        resources.ApplyResources(Me.OptionsSplitter, StringTable.ReadString(21631))
        Me.OptionsSplitter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.OptionsSplitter.Name = StringTable.ReadString(21631)
        '
        'OptionsSplitter.Panel1
        '
        Me.OptionsSplitter.Panel1.Controls.Add(Me.NavigationTree)
        '
        'OptionsSplitter.Panel2
        '
        Me.OptionsSplitter.Panel2.Controls.Add(Me.MainTabControl)
        '
        'ApplyButton
        '
        resources.ApplyResources(Me.ApplyButton, StringTable.ReadString(42328))
        Me.ApplyButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ApplyButton.Name = StringTable.ReadString(42328)
        Me.ApplyButton.UseVisualStyleBackColor = True
        '
        'PreviewControl
        '
        Me.PreviewControl.AllowPrint = False
        Me.PreviewControl.AllowSave = False
        resources.ApplyResources(Me.PreviewControl, StringTable.ReadString(27297))
        Me.PreviewControl.AvailablePreviewActions = CType(1920466803, C1.Win.C1Preview.C1PreviewActionFlags)
        Me.PreviewControl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PreviewControl.ColorMode = False
        Me.PreviewControl.Document = Nothing
        Me.PreviewControl.ExportDirectory = Nothing
        Me.PreviewControl.ExportFileName = Nothing
        Me.PreviewControl.Landscape = False
        Me.PreviewControl.Name = StringTable.ReadString(27297)
        Me.PreviewControl.NavigationPanel = True
        Me.PreviewControl.PaperKind = System.Drawing.Printing.PaperKind.Custom
        Me.PreviewControl.PrintDocument = Nothing
        Me.PreviewControl.S1MultiDocument = Nothing
        Me.PreviewControl.ShowToolBars = True
        Me.PreviewControl.ZoomFactor = 0.316783577169519R
        Me.PreviewControl.ZoomMode = CType(3, C1.Win.C1Preview.ZoomModeEnum)
        '
        'PrintSettingsForm
        '
        resources.ApplyResources(Me, StringTable.ReadString(39805))
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ApplyButton
        Me.ControlBox = False
        Me.Controls.Add(Me.ApplyButton)
        Me.Controls.Add(Me.OptionsSplitter)
        Me.Controls.Add(Me.PreviewControl)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.BrowseButton2)
        Me.Controls.Add(Me.SaveButton)
        Me.Controls.Add(Me.PrinterComboBox)
        Me.Controls.Add(Me.PrinterLabel)
        Me.Controls.Add(Me.CaptionLabel)
        Me.Controls.Add(Me.PaperSizeComboBox2)
        Me.Controls.Add(Me.BrowseButton)
        Me.Controls.Add(Me.StatusBarControl)
        Me.Name = StringTable.ReadString(27930)
        CType(Me.StatusPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GeneralTab.ResumeLayout(False)
        Me.MarginsGroup.ResumeLayout(False)
        Me.MarginsGroup.PerformLayout()
        Me.ColorGroupBox2.ResumeLayout(False)
        Me.OrientationGroup.ResumeLayout(False)
        Me.MarginsTab.ResumeLayout(False)
        Me.HeaderGroup.ResumeLayout(False)
        Me.HeaderGroup.PerformLayout()
        Me.FooterTab.ResumeLayout(False)
        Me.FooterGroup.ResumeLayout(False)
        Me.FooterGroup.PerformLayout()
        Me.HeaderTab.ResumeLayout(False)
        Me.ScaleGroup.ResumeLayout(False)
        Me.ScaleGroup.PerformLayout()
        Me.FileTab.ResumeLayout(False)
        Me.StyleGroupBox.ResumeLayout(False)
        Me.StyleGroupBox.PerformLayout()
        CType(Me.ScaleNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PreviewTab.ResumeLayout(False)
        Me.PreviewGroup.ResumeLayout(False)
        Me.PreviewGroup.PerformLayout()
        Me.ZoomTab.ResumeLayout(False)
        Me.ZoomGroup.ResumeLayout(False)
        Me.ZoomGroup.PerformLayout()
        Me.PageRangeTab.ResumeLayout(False)
        Me.PageRangeGroup.ResumeLayout(False)
        Me.PageRangeGroup.PerformLayout()
        Me.ColorGroupBox3.ResumeLayout(False)
        Me.ColorGroupBox3.PerformLayout()
        Me.GeneralTabPage.ResumeLayout(False)
        Me.FilterGroupBox.ResumeLayout(False)
        Me.FilterGroupBox.PerformLayout()
        CType(Me.LineSpacingInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RangeGroupBox.ResumeLayout(False)
        Me.AdvancedTabPage.ResumeLayout(False)
        Me.AdvancedTabPage.PerformLayout()
        Me.ColorGroupBox.ResumeLayout(False)
        Me.ColorGroupBox.PerformLayout()
        CType(Me.BottomMarginUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RightMarginInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PointSizeNumeric, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BottomMarginInput, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ZoomGroupBox.ResumeLayout(False)
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PreviewPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FontGroupBox.ResumeLayout(False)
        Me.PreviewTabPage.ResumeLayout(False)
        Me.MarginsGroupBox.ResumeLayout(False)
        Me.OrientationGroupBox.ResumeLayout(False)
        Me.ExportTabPage.ResumeLayout(False)
        Me.DestinationGroupBox.ResumeLayout(False)
        Me.DestinationGroupBox.PerformLayout()
        Me.FontOptionsPanel.ResumeLayout(False)
        Me.FontOptionsPanel.PerformLayout()
        Me.MainTabControl.ResumeLayout(False)
        Me.FontTab.ResumeLayout(False)
        Me.MarginGroupBox.ResumeLayout(False)
        Me.MarginGroupBox.PerformLayout()
        Me.OptionsSplitter.Panel1.ResumeLayout(False)
        Me.OptionsSplitter.Panel2.ResumeLayout(False)
        CType(Me.OptionsSplitter, System.ComponentModel.ISupportInitialize).EndInit()
        Me.OptionsSplitter.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
