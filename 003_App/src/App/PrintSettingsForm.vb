' Declares the controls of a Windows Forms dialog, together with a few private tracking fields. By
' their names, the controls form option pages for watermarks, excluded files, bitmaps, connecting
' lines, coversheets, dividers, line numbers, page layout, headers and footers, fonts and the
' table of contents. These pages sit beside a tree view, a preview control, a status bar, and
' open, save and folder dialogs. Every control field is WithEvents, so handlers in the class can
' attach to it through Handles clauses. The private fields at the end hold lookup collections and
' Boolean flags for each instance, plus one list that all instances share.
Imports System.ComponentModel

Namespace App
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class PrintSettingsForm
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private _components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because the field is WithEvents, assigning a different control to it moves every
    ''' Handles-clause handler from the old control to the new one, and assigning Nothing detaches
    ''' them. Controls should therefore be swapped only through these fields.
    ''' </summary>
    Friend WithEvents _showPreviewInLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' This preview control comes from an external preview library, not from Windows Forms, so its
    ''' members and events follow that library's API rather than the standard PrintPreviewControl.
    ''' </summary>
    Friend WithEvents _printPreviewControl As BelveNex.PrintPreview.S1PrintPreviewControl
    Friend WithEvents _toolTips As System.Windows.Forms.ToolTip
    Friend WithEvents _previewLanguageComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _deviceComboBox As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' The folder, open and save dialogs are modal once shown with ShowDialog, and their chosen
    ''' paths are valid only when the call returns DialogResult.OK.
    ''' </summary>
    Friend WithEvents _browseFolderDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents _openFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents _optionsImageList As System.Windows.Forms.ImageList
    Friend WithEvents _toolbarImageList As System.Windows.Forms.ImageList
    ''' <summary>
    ''' StatusBar, StatusBarPanel and ToolBarButton belong to the older Windows Forms control set of
    ''' .NET Framework, and later .NET releases do not include them.
    ''' </summary>
    Friend WithEvents _progressPanel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents _mainStatusBar As System.Windows.Forms.StatusBar
    Friend WithEvents _optionsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents _generalGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _closedOutlinesCodeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _produceIndexGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Windows Forms automatically unchecks the other radio buttons only among those sharing one
    ''' parent control, so these five must stay in the same container for their choice to remain
    ''' exclusive.
    ''' </summary>
    Friend WithEvents _indexEndOfPrintoutRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _indexEndOfSolutionRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _indexEndOfProjectRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _indexEndOfProjectItemRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _indexNoneRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _printTocCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _printGeneratedCodeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _watermarkTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _watermarksGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _renderWatermarkCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _watermarkBitmapFilenameLabel As System.Windows.Forms.Label
    Friend WithEvents _watermarkFilenameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _watermarkBitmapFileButton As System.Windows.Forms.Button
    Friend WithEvents _excludeFilesTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _excludeFilesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _excludeFilesRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents _excludeFilesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _bitmapsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _bitmapsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _alignmentLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' A ToolBarButton is a component, not a control, and has no Click event of its own. Presses on
    ''' these three alignment buttons reach the code through the owning ToolBar's ButtonClick event,
    ''' where the pressed button is passed in the event arguments.
    ''' </summary>
    Friend WithEvents _leftAlignBitmapButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _centerAlignBitmapButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _rightAlignBitmapButton As System.Windows.Forms.ToolBarButton
    Friend WithEvents _bitmapDirectoryButton As System.Windows.Forms.Button
    Friend WithEvents _bitmapDirectoryTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _bitmapsDirectoryLabel As System.Windows.Forms.Label
    Friend WithEvents _alternativeLineColorTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _connectingLinesTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _connectingLinesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _printConnectionsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _lineColorLabel As System.Windows.Forms.Label
    Friend WithEvents _thicknessLabel As System.Windows.Forms.Label
    Friend WithEvents _connectingLinesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _coversheetTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _coversheetGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _renderCoversheetCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _coversheetFilenameLabel As System.Windows.Forms.Label
    Friend WithEvents _coversheetFileButton As System.Windows.Forms.Button
    Friend WithEvents _coversheetFilenameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents _dividersTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _dividersGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _dividerForLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The line, none and page-break divider buttons (page break is declared further down) rely on
    ''' the same shared-parent rule for their mutual exclusion.
    ''' </summary>
    Friend WithEvents _dividerLineRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _dividerNoneRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _dividerForListBox As System.Windows.Forms.ListBox
    Friend WithEvents _dividerLineAttributesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _dividerColorLabel As System.Windows.Forms.Label
    Friend WithEvents _lineThicknessLabel As System.Windows.Forms.Label
    Friend WithEvents _dividerLinesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _lineNumbersTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _lineNumbersGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' NumericUpDown.Value is a Decimal clamped to Minimum and Maximum, and setting it in code
    ''' outside that range throws ArgumentOutOfRangeException. A stored step of 0, for example,
    ''' fails if Minimum is 1.
    ''' </summary>
    Friend WithEvents _lineNumberStepNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _lineIntervalLabel As System.Windows.Forms.Label
    Friend WithEvents _printLineNumbersCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _resetLineNumbersGroupBox As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' Resetting at project items, at procedures or never is one exclusive choice only while these
    ''' three buttons share a parent.
    ''' </summary>
    Friend WithEvents _resetAtProjectItemRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _resetAtProcedureRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _resetNeverRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _pageLayoutTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _headerFooterTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _headerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _footerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _footerCentreComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _footerLeftComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _footerRightComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _footerCentreLabel As System.Windows.Forms.Label
    Friend WithEvents _footerLeftLabel As System.Windows.Forms.Label
    Friend WithEvents _footerRightLabel As System.Windows.Forms.Label
    Friend WithEvents _headerCentreComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _headerRightComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _headerLeftComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _headerRightLabel As System.Windows.Forms.Label
    Friend WithEvents _headerCentreLabel As System.Windows.Forms.Label
    Friend WithEvents _headerLeftLabel As System.Windows.Forms.Label
    Friend WithEvents _fontsTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _fontsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _fontBackgroundLabel As System.Windows.Forms.Label
    Friend WithEvents _fontBoldCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _fontForegroundLabel As System.Windows.Forms.Label
    Friend WithEvents _monochromePrintingCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _fontNameComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _fontSizeComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _fontForListBox As System.Windows.Forms.ListBox
    Friend WithEvents _fontSizeLabel As System.Windows.Forms.Label
    Friend WithEvents _fontsForLabel As System.Windows.Forms.Label
    Friend WithEvents _fontNameLabel As System.Windows.Forms.Label
    Friend WithEvents _outputCommentLinesCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _outputTraceGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _traceNoticeLabel As System.Windows.Forms.Label
    Friend WithEvents _outputTraceCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _dividerPageBreakRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _saveOptionsButton As System.Windows.Forms.Button
    Friend WithEvents _loadOptionsButton As System.Windows.Forms.Button
    Friend WithEvents _bottomToolbarImageList As System.Windows.Forms.ImageList
    Friend WithEvents _saveFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents _optionsForLabel As System.Windows.Forms.Label
    Friend WithEvents _measureInLabel As System.Windows.Forms.Label
    Friend WithEvents _measuringSystemComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _portraitRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _landscapeRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents _portraitPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _landscapePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents _marginBottomLabel As System.Windows.Forms.Label
    Friend WithEvents _marginLeftLabel As System.Windows.Forms.Label
    Friend WithEvents _marginRightLabel As System.Windows.Forms.Label
    Friend WithEvents _paperSizeGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _paperSizesComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _marginTopLabel As System.Windows.Forms.Label
    Friend WithEvents _dividerKeepProcedureTogetherCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _splitContainer As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' The four margin spinners follow the same Decimal range rule, so a saved margin must be
    ''' clamped before assignment or the assignment throws.
    ''' </summary>
    Friend WithEvents _topMarginNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _rightMarginNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _leftMarginNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _bottomMarginNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _cancelButton As System.Windows.Forms.Button
    Friend WithEvents _bookletPrintingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _fontSampleLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' The color pickers use the ColorPicker type from the VScodePrint namespace rather than a
    ''' Windows Forms control, so their events come from that type.
    ''' </summary>
    Friend WithEvents _connectingLinesColorPicker As VScodePrint.ColorPicker
    Friend WithEvents _dividerLineColorPicker As VScodePrint.ColorPicker
    Friend WithEvents _fontBackgroundColorPicker As VScodePrint.ColorPicker
    Friend WithEvents _fontForegroundColorPicker As VScodePrint.ColorPicker
    Friend WithEvents _colorUsingLabel As System.Windows.Forms.Label
    Friend WithEvents _colorUsingComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents _fontsAndColorsPanel As System.Windows.Forms.Panel
    Friend WithEvents _tocTabPage As System.Windows.Forms.TabPage
    Friend WithEvents _tocGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _sortTocCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _includeMethodsInTocCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _includePropertiesInTocCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _outputTocCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _startOddPageTocIndexCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _startOddPageProjectItemCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _alternativeLineColorGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents _alternativeLineColorPicker As VScodePrint.ColorPicker
    Friend WithEvents _useAlternativeLineColorsCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents _alternativeLineColorDefaultButton As System.Windows.Forms.Button
    ''' <summary>
    ''' The alpha-blend spinner is a NumericUpDown too, so values loaded into it must lie between
    ''' its Minimum and Maximum.
    ''' </summary>
    Friend WithEvents _alphaBlendNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents _alphaBlendLabel As System.Windows.Forms.Label
    Friend WithEvents _alternativeLineBackgroundLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' This field is separate from _connectingLinesColorPicker despite the similar name, and each
    ''' refers to its own control.
    ''' </summary>
    Friend WithEvents _connectingLineColorPicker As VScodePrint.ColorPicker

    'Administration stuff
    Private Const FormKey As String = "frmOptions"

    'Trackers
    Private _optionsTreeNode As TreeNode

    ''' <summary>
    ''' Being a non-generic SortedList, it keeps its keys ordered by their comparer, throws
    ''' ArgumentException when Add meets a duplicate key, and throws ArgumentNullException for a
    ''' Nothing key. Values come back as Object and need a cast.
    ''' </summary>
    Private _entryMap As SortedList
    ''' <summary>
    ''' Microsoft.VisualBasic.Collection indexes from 1, not 0, and its string keys ignore case.
    ''' Adding an item under an existing key throws ArgumentException.
    ''' </summary>
    Private _controlItems As Collection
    ''' <summary>
    ''' The same 1-based, case-insensitive key rules apply to this collection of control groups.
    ''' </summary>
    Private _controlGroups As Collection
    ''' <summary>
    ''' Starts as False, like every Boolean field here, until code in the class sets it.
    ''' </summary>
    Private _isInitializing As Boolean
    ''' <summary>
    ''' Starts as Nothing, not as an empty string, so comparisons and string calls on it must allow
    ''' for Nothing.
    ''' </summary>
    Private _currentOptionsName As String
    ''' <summary>
    ''' Being Shared, a single list serves every instance of the form. WeakReference does not keep a
    ''' form alive, so after a collection Target returns Nothing and IsAlive is False while the
    ''' entry stays in the list. List(Of T) is not thread-safe, so access should stay on one thread.
    ''' </summary>
    Private Shared _instanceReferences As New List(Of WeakReference)

    ''' <summary>
    ''' These three flags start as False with each new instance, so they describe only the instance
    ''' that holds them.
    ''' </summary>
    Private _suppressRefresh As Boolean
    Private _isLoaded As Boolean
    Private _isRefreshing As Boolean

End Class
End Namespace
