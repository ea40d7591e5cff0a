' Holds the state for turning code into a print preview document. Read-only properties hand out
' the renderer objects, and PromptBeforeSave reads and writes one option of the host IDE. Title
' trims the solution's full name down to a short label, and AddDocument hands documents to the
' shared multi-document. The CreateRenderObject overloads append text to the render source and log
' an action first. They return an empty render object when the user cancels or an exception is
' caught. Option Compare Text makes the string "=" comparisons here ignore case.
Option Compare Text

Imports EnvDTE
Imports Microsoft.VisualStudio.CommandBars
Imports BelveNex.Outlines
Imports BelveNex.PrintPreview
Imports C1.C1Report
Imports C1.C1Preview

Namespace App
Partial Friend Class CodeElementPrinter
    Implements IDisposable

#Region "Debug Variables"
	Private Const ProcessorClassName As String = "clsCodeProcessor"
#End Region

#Region " Member Variables and Events "
	''' <summary>
	''' Declared WithEvents so that handlers on this class can receive events raised by the
	''' validator.
	''' </summary>
	Private WithEvents Registration As LicenseValidator2
	Private _isDisposed As Boolean
	Private _progressTextFormat As String
	Private _isBusy As Boolean
	Private _isCancelled As Boolean
	''' <summary>
	''' Sorted keyed collections like this one keep their entries ordered by key, and adding a key
	''' that is already present throws.
	''' </summary>
	Private _configurationNames As SortedList = New SortedList
	Private _totalBytes As Long
	Private _currentPage As Integer
	Private _outline As BelveNex.Outlines.Outline = Nothing
	Private _previewControl As BelveNex.PrintPreview.S1PrintPreviewControl
	Private _operationCount As Integer
	Private _previewStyle As C1.C1Preview.Style
	Private _isCompleted As Boolean
	Private _sortOrder As FormatCommand.SortOrder
	Private _documentsByName As Hashtable = New Hashtable()
	Private _missingFiles As Hashtable = New Hashtable()
	Private _generateProgressForm As VScodePrint.frmGenerateProgress
	Private _isRendering As Boolean
	Private _isPrinting As Boolean

	Private _pendingDocuments As Collection
	Private _rtfParser As CodeWindowRtfParser
	Private _indexBuilder As IndexBuilder = New IndexBuilder()
	Private _projectItemMembers As VScodePrint.clsProjectItemMembers

	Private _basicRenderer As BasicRenderer
	Private _previewRenderer As PreviewRenderer
	Private _cssRenderer As CssPreviewRenderer
	Private _sourceCodeRenderer As SourceCodeRenderer
	Private _renderBasic As RenderBasic
	Private _basicSourceRenderer As BasicSourceRenderer
	Private _textBuilder As RenderTextBuilder

	Private _outlinesByLine As SortedList = New SortedList
	Private _paperSizes As Collection
	Private _isDisposed2 As Boolean
	Private _licenseState As ValidationConstants.ResultCode

	Private _lastSolutionName As String = ""
	Private _lastProjectName As String = ""
	Private _scale As Double
	Private _renderSource As BelveNex.PrintPreview.S1RenderSourceCode
	Private _printDocument As BelveNex.PrintPreview.S1PrintDocument
	Private _coverDocument As BelveNex.PrintPreview.S1PrintDocument
	Private _contentsDocument As BelveNex.PrintPreview.S1PrintDocument
	Private _savedPromptBeforeSave As Boolean = False
	Private _documentCollection As Collection = New Collection
	Private _nodeLocator As SolutionTreeLoader
	''' <summary>
	''' Every AddDocument call goes to this object, so it must be assigned before AddDocument runs,
	''' or the call fails with a null reference.
	''' </summary>
	Private WithEvents _multiDocument As BelveNex.PrintPreview.S1MultiDocument

#Region " Printing is in Preview Property Variables and Events "
	Private WithEvents Preview As PreviewForm
	Private WithEvents Logger As ProgressForm
#End Region
#End Region
#Region " Public Properties "

    Friend ReadOnly Property BasicRenderer() As BasicRenderer
        Get
            Return _basicRenderer
        End Get
    End Property

    Friend ReadOnly Property PreviewRenderer() As PreviewRenderer
        Get
            Return _previewRenderer
        End Get
    End Property

    Friend ReadOnly Property CssPreviewRenderer() As CssPreviewRenderer
        Get
            Return _cssRenderer
        End Get
    End Property

    Friend ReadOnly Property SourceCodeRenderer() As SourceCodeRenderer
        Get
            Return _sourceCodeRenderer
        End Get
    End Property

    Friend ReadOnly Property RenderBasic() As RenderBasic
        Get
            Return _renderBasic
        End Get
    End Property

    Friend ReadOnly Property BasicSourceRenderer() As BasicSourceRenderer
        Get
            Return _basicSourceRenderer
        End Get
    End Property

    Friend ReadOnly Property RenderTextBuilder() As RenderTextBuilder
        Get
            Return _textBuilder
        End Get
    End Property

#Region "Command Events addition for Customization and to come with Add-in "

    ''' <summary>
    ''' Write-only, so the assigned members object can be used inside this class but never read back
    ''' through the property.
    ''' </summary>
    Friend WriteOnly Property ProjectMembers() As VScodePrint.clsProjectItemMembers
        Set(ByVal Value As VScodePrint.clsProjectItemMembers)
            Me._projectItemMembers = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' The getter and the setter both look the option up again on each access, by category, page
    ''' and item name taken from the string table. The value is never cached here.
    ''' </summary>
    Friend Property PromptBeforeSave() As Boolean
        Get
            Dim prop As EnvDTE.Property = FormatCommand.HostApplication.Properties(StringTable.ReadString(1117), StringTable.ReadString(1140)).Item(StringTable.ReadString(1179))
            ' CBool converts the option's Object value. A value that cannot be converted throws
            ' here.
            Return CBool(prop.Value)
        End Get
        Set(ByVal Value As Boolean)
            Dim prop As EnvDTE.Property = FormatCommand.HostApplication.Properties(StringTable.ReadString(1117), StringTable.ReadString(1140)).Item(StringTable.ReadString(1179))
            prop.Value = Value
        End Set
    End Property

    '  --------------------------------------------------
    '  
    '  Solution File Name Path:
    '
    '  --------------------------------------------------
    Private ReadOnly Property Title() As String
        Get
            Dim sN As String

            sN = FormatCommand.Dte.Solution.FullName
            Dim nIndex As Integer
            ' Takes the last occurrence of the separator, so only the text after the final
            ' separator is kept. For example, if the separator is found at index 10, the file part
            ' starts at index 11.
            nIndex = sN.LastIndexOf(StringTable.ReadString(1236))
            ' With no separator in the name, the full solution name is returned untrimmed.
            If nIndex = -1 Then Return FormatCommand.Dte.Solution.FullName
            Dim sFile As String = sN.Substring(nIndex + 1)
            ' Cuts the file part at a second string-table marker, leaving the short name used as
            ' the title.
            sN = FormatCommand.GetTextBefore(sFile, StringTable.ReadString(1239))
            Return sN
        End Get
    End Property
#End Region
#Region " Public Methods "
    '--------------------------------------------
    '
    '  AddDocument
    '
    '--------------------------------------------
    Public Sub AddDocument(ByVal document As BelveNex.PrintPreview.S1PrintDocument, ByVal renderCodeFile As Boolean)
        ' The renderCodeFile flag is passed through unchanged, so how it is handled depends on the
        ' multi-document.
        Me._multiDocument.AddDocument(document, renderCodeFile)
    End Sub

    ''' <summary>
    ''' Appends text using the shared preview style. The result starts as an empty render object, so
    ''' callers always get a non-null object, even when the user has cancelled or the append throws.
    ''' </summary>
    Private Function CreateRenderObject(ByVal sText As String) As C1.C1Preview.RenderObject
        Dim retObject As C1.C1Preview.RenderObject
        Dim sTemp As String = ""
        retObject = New C1.C1Preview.RenderEmpty

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(1275), "")
            ' Once cancel is requested, nothing is appended and the empty render object is
            ' returned.
            If Not FormatCommand.CancelRequested Then
                retObject = Me._renderSource.AppendText(sText, Me._previewStyle)
            End If
        Catch ex As Exception
            ' Errors are logged and swallowed rather than passed to the caller. The context
            ' argument is always empty here.
            FormatCommand.LogError(ex, sTemp)
        End Try

        Return retObject
    End Function

    ''' <summary>
    ''' Same as the other overload, but the caller supplies the style, and empty text is handled
    ''' first.
    ''' </summary>
    Private Function CreateRenderObject(ByVal sText As String, ByVal style As C1.C1Preview.Style) As C1.C1Preview.RenderObject
        Dim retObject As C1.C1Preview.RenderObject
        Dim sTemp As String = ""
        retObject = New C1.C1Preview.RenderEmpty

        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(1242), StringTable.ReadString(1275), "")
            ' In VB a Nothing string also equals "" under "=", so both null and empty text take
            ' the argument-free append. That path returns before the cancel check, so it runs even
            ' after a cancel. If it throws, the catch logs the error and the empty object is
            ' returned.
            If sText = "" Then
                Return Me._renderSource.AppendText()
            End If
            If Not FormatCommand.CancelRequested Then
                retObject = Me._renderSource.AppendText(sText, style)
            End If
        Catch ex As Exception
            FormatCommand.LogError(ex, sTemp)
        End Try

        Return retObject
    End Function
#End Region
End Class
End Namespace
