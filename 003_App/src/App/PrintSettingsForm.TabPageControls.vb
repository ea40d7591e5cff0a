Namespace App
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every field below is declared WithEvents, so any Handles clause in this class binds to
    ''' whichever control the field holds at that moment. Assigning a different control moves the
    ''' handlers onto it, and a field left Nothing raises no events.
    ''' </summary>
    Friend WithEvents ColorGroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents SubtitleLabel As System.Windows.Forms.Label
    Friend WithEvents ColorLevelCombo As System.Windows.Forms.ComboBox
    Friend WithEvents GeneralTabPage As System.Windows.Forms.TabPage
    Friend WithEvents FilterGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' A NumericUpDown holds a Decimal clamped to its Minimum and Maximum (0 and 100 unless
    ''' changed), so typed values outside that range are pulled back to the nearest bound.
    ''' </summary>
    Friend WithEvents LineSpacingInput As System.Windows.Forms.NumericUpDown
    Friend WithEvents QualityLabel As System.Windows.Forms.Label
    Friend WithEvents IncludeHeadersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents RangeGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' These three radio buttons exclude each other only while they share a parent container, so
    ''' moving one into another group lets two be checked at once.
    ''' </summary>
    Friend WithEvents AllPagesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents CurrentPageRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents CustomRangeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents AdvancedTabPage As System.Windows.Forms.TabPage
    Friend WithEvents PreviewTabPage As System.Windows.Forms.TabPage
    Friend WithEvents MarginsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents OrientationGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' A ComboBox reports SelectedIndex -1 when nothing is chosen, and in the editable DropDown
    ''' style its Text can hold a value that is not in Items, so readers must handle both cases.
    ''' </summary>
    Friend WithEvents PaperSizeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ScaleComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DpiComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents ScaleLabel2 As System.Windows.Forms.Label
    Friend WithEvents PaperSizeLabel As System.Windows.Forms.Label
    Friend WithEvents MarginLabel As System.Windows.Forms.Label
    Friend WithEvents CenterComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DuplexComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents CollationComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents DuplexLabel As System.Windows.Forms.Label
    Friend WithEvents CollationLabel As System.Windows.Forms.Label
    Friend WithEvents CopiesLabel As System.Windows.Forms.Label
    Friend WithEvents ExportTabPage As System.Windows.Forms.TabPage
    Friend WithEvents DestinationGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DestinationLabel As System.Windows.Forms.Label
    Friend WithEvents BoldCheck As System.Windows.Forms.CheckBox
    Friend WithEvents FileNameLabel As System.Windows.Forms.Label
    Friend WithEvents EmbedFontsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents EncodingComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents FontSizeBox As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' SelectedIndex is -1 when no entry is selected, which includes the state after the Items
    ''' collection is cleared.
    ''' </summary>
    Friend WithEvents FontItemList As System.Windows.Forms.ListBox
    Friend WithEvents PagesLabel As System.Windows.Forms.Label
    Friend WithEvents ProgressLabel As System.Windows.Forms.Label
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents MainTabControl As System.Windows.Forms.TabControl
    ''' <summary>
    ''' The Global prefix resolves the type from the root namespace, so a namespace or type named
    ''' System inside App cannot shadow it; the earlier declarations lack the prefix and would be
    ''' affected by such a name.
    ''' </summary>
    Friend WithEvents ShowPreviewCheckBox As Global.System.Windows.Forms.CheckBox
    Friend WithEvents ColorGroupBox2 As Global.System.Windows.Forms.GroupBox
    Friend WithEvents ColorLabel As Global.System.Windows.Forms.Label
    Friend WithEvents GrayscaleCheckBox As Global.System.Windows.Forms.CheckBox
    Friend WithEvents GrayscaleRadio As Global.System.Windows.Forms.RadioButton
    Friend WithEvents BrowseButton2 As Global.System.Windows.Forms.Button
    Friend WithEvents SaveButton As Global.System.Windows.Forms.Button
    Friend WithEvents ThumbnailImageList As Global.System.Windows.Forms.ImageList
    ''' <summary>
    ''' Unlike the other fields, this dialog is Private, so only code in this class can show it or
    ''' read its FileName.
    ''' </summary>
    Private WithEvents SaveDialog As Global.System.Windows.Forms.SaveFileDialog
    Friend WithEvents NoteLabel As Global.System.Windows.Forms.Label
    Friend WithEvents VersionLabel As Global.System.Windows.Forms.Label
    Friend WithEvents ColorNameCombo As Global.System.Windows.Forms.ComboBox
    Friend WithEvents ZoomGroupBox As Global.System.Windows.Forms.GroupBox
    Friend WithEvents FitToWidthRadioButton As Global.System.Windows.Forms.RadioButton
    Friend WithEvents ActualSizeRadioButton As Global.System.Windows.Forms.RadioButton
    Friend WithEvents LogoPictureBox As Global.System.Windows.Forms.PictureBox
    ''' <summary>
    ''' Setting a new Image on a PictureBox does not dispose the previous one, so replacing images
    ''' repeatedly keeps the old bitmaps alive until they are disposed explicitly.
    ''' </summary>
    Friend WithEvents PreviewPictureBox As Global.System.Windows.Forms.PictureBox
    Friend WithEvents HintLabel As Global.System.Windows.Forms.Label
    Friend WithEvents WarningLabel As Global.System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As Global.System.Windows.Forms.Label
End Class
End Namespace
