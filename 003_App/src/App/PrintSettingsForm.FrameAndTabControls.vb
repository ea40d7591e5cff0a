Namespace App
Partial Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every field here is declared WithEvents, so a handler with a Handles clause naming one of
    ''' them is bound to whatever instance the field holds at the time. Assigning a new control
    ''' moves those handlers to it. The field is Nothing until something is assigned.
    ''' </summary>
    Friend WithEvents PrinterLabel As System.Windows.Forms.Label
    Friend WithEvents PreviewControl As BelveNex.PrintPreview.S1PrintPreviewControl
    Friend WithEvents HelpToolTip As System.Windows.Forms.ToolTip
    ''' <summary>
    ''' For this ComboBox and the others below, SelectedIndex is -1 and SelectedItem is Nothing
    ''' while no entry is chosen. Code that reads them must allow for that.
    ''' </summary>
    Friend WithEvents PrinterComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents PaperSizeComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    ''' <summary>
    ''' Both dialogs report the user's choice through the DialogResult returned by ShowDialog.
    ''' SelectedPath or FileName should only be trusted when that result is OK.
    ''' </summary>
    Friend WithEvents FolderDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents SourceFileDialog As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' ImageList images are looked up by index or key, so inserting or removing one shifts the icon
    ''' any index-based control shows.
    ''' </summary>
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents LargeImageList As System.Windows.Forms.ImageList
    Friend WithEvents CaptionLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The panel is drawn only after it is added to the StatusBar's Panels collection and
    ''' ShowPanels is True. Otherwise the bar shows its own Text instead.
    ''' </summary>
    Friend WithEvents StatusPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarControl As System.Windows.Forms.StatusBar
    Friend WithEvents NavigationTree As System.Windows.Forms.TreeView
    Friend WithEvents GeneralTab As System.Windows.Forms.TabPage
    Friend WithEvents MarginsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ShowHeaderCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents OrientationGroup As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Radio buttons clear each other automatically only when they share the same parent container.
    ''' Buttons placed in different group boxes are checked independently.
    ''' </summary>
    Friend WithEvents PortraitRadio As System.Windows.Forms.RadioButton
    Friend WithEvents LandscapeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents RadioOptionThird As System.Windows.Forms.RadioButton
    Friend WithEvents FitRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ActualSizeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents ShowFooterCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PrintBackgroundCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents MarginsTab As System.Windows.Forms.TabPage
    Friend WithEvents HeaderGroup As System.Windows.Forms.GroupBox
    Friend WithEvents DuplexCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents HeaderLabel As System.Windows.Forms.Label
    Friend WithEvents DataPathBox As System.Windows.Forms.TextBox
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents FooterTab As System.Windows.Forms.TabPage
    Friend WithEvents FooterGroup As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' RichTextBox keeps formatted content in its Rtf property, while Text returns only the plain
    ''' characters.
    ''' </summary>
    Friend WithEvents FooterRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents FooterTextBox As System.Windows.Forms.TextBox
    Friend WithEvents HeaderTab As System.Windows.Forms.TabPage
    Friend WithEvents ScaleGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ScaleLabel3 As System.Windows.Forms.Label
    Friend WithEvents AlignmentToolBar As System.Windows.Forms.ToolBar
    ''' <summary>
    ''' ToolBarButton raises no click event of its own. A press arrives through the owning ToolBar's
    ''' ButtonClick event, and handlers tell buttons apart by comparing e.Button with these fields.
    ''' </summary>
    Friend WithEvents PrintToolBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents PreviewToolBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents CloseToolBarButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents PrintButton As System.Windows.Forms.Button
    Friend WithEvents FilePathTextBox As System.Windows.Forms.TextBox
    Friend WithEvents FilePathLabel As System.Windows.Forms.Label
    Friend WithEvents FileTab As System.Windows.Forms.TabPage
    Friend WithEvents PreviewTab As System.Windows.Forms.TabPage
    Friend WithEvents PreviewGroup As System.Windows.Forms.GroupBox
    Friend WithEvents AutoPreviewCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PreviewLabel As System.Windows.Forms.Label
    Friend WithEvents ZoomLabel As System.Windows.Forms.Label
    Friend WithEvents ColorTargetBox As System.Windows.Forms.ComboBox
    Friend WithEvents ZoomTab As System.Windows.Forms.TabPage
    Friend WithEvents ZoomGroup As System.Windows.Forms.GroupBox
    Friend WithEvents FitWidthCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PageLabel As System.Windows.Forms.Label
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents HeaderInput As System.Windows.Forms.TextBox
    Friend WithEvents PageRangeTab As System.Windows.Forms.TabPage
    Friend WithEvents PageRangeGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PageRangeLabel As System.Windows.Forms.Label
    Friend WithEvents AllPagesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents MonochromeRadio As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' ListBox SelectedIndex is -1 when no element is selected, including when the list is empty.
    ''' </summary>
    Friend WithEvents ElementList As System.Windows.Forms.ListBox

End Class
End Namespace
