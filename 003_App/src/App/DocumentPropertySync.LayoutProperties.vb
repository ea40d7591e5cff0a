' Clears the read-only and hidden attributes of a file, and exposes integer layout properties.
' Each property keeps its value in a backing field of this class and, when set, also pushes it to
' a named "OptionEditor" setting through FormatCommand.Dte.Properties. Getters read only the
' backing field, but several of them return 2 until the matching FormatCommand.DocumentState flag
' reports the value as set. Setters leave those flags unchanged, so while a flag is false its
' getter keeps returning 2 after any assignment.
Option Strict Off
Option Explicit On

Namespace App
Partial Friend Class DocumentPropertySync

    ''' <summary>
    ''' Does nothing when the file does not exist; otherwise it changes the attributes through a
    ''' FileInfo, so each assignment writes to the file on disk.
    ''' </summary>
    Public Sub ClearReadOnly(ByVal filePath As String)
        '파일이 있는지 없는지 확인
        If System.IO.File.Exists(filePath) = True Then
            Dim fi As New System.IO.FileInfo(filePath)
            '읽기 전용 인가?
            If (fi.Attributes And System.IO.FileAttributes.ReadOnly) > 0 Then
                ' And Not clears only the ReadOnly bit and keeps the other attributes.
                fi.Attributes = fi.Attributes And Not System.IO.FileAttributes.ReadOnly
            End If
            '다른속성 포함
            If (fi.Attributes And Not 0) Then
                ' The Hidden bit is cleared the same way without touching the other flags.
                fi.Attributes = fi.Attributes And Not System.IO.FileAttributes.Hidden
            End If
        End If
    End Sub


    Friend Property Priority2() As Integer
        Get
            Return PageWidth
        End Get
        Set(ByVal value As Integer)
            PageWidth = value
            ' The field is stored before the Dte write, so if the property lookup throws, the
            ' getter still returns the new value.
            FormatCommand.Dte.Properties("OptionEditor", "MyPrintOrder").Item("Value").Value = value
        End Set
    End Property
    Friend Property Quality2() As Integer
        Get
            ' Example: before the quality flag is set, assigning 5 stores ColumnGap = 5 and writes
            ' PrintZoomLevel, yet the getter keeps returning 2.
            If FormatCommand.DocumentState.IsQualitySet Then
                Return ColumnGap
            Else 'default값
                Return 2
            End If
        End Get
        Set(ByVal value As Integer)
            ColumnGap = value
            FormatCommand.Dte.Properties("OptionEditor", "PrintZoomLevel").Item("Value").Value = value
        End Set
    End Property
    Friend Property Depth() As Integer
        Get
            If FormatCommand.DocumentState.IsDepthSet Then
                Return PageHeight
            Else 'default값
                Return 2
            End If
        End Get
        Set(ByVal value As Integer)
            PageHeight = value
            FormatCommand.Dte.Properties("OptionEditor", "PrintZoomMode").Item("Value").Value = value
        End Set
    End Property
    Friend Property Width() As Integer
        Get
            If FormatCommand.DocumentState.IsWidthSet Then
                Return LeftMargin
            Else 'default값
                Return 2
            End If
        End Get
        Set(ByVal value As Integer)
            LeftMargin = value
            FormatCommand.Dte.Properties("OptionEditor", "PrtInfoPrintMode").Item("Value").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Scale, Flags, Margin and Priority2 have no flag check and always return their field, so a
    ''' value written here is read back at once.
    ''' </summary>
    Friend Property Scale() As Integer
        Get
            Return RightMargin
        End Get
        Set(ByVal value As Integer)
            RightMargin = value
            FormatCommand.Dte.Properties("OptionEditor", "FlyShow").Item("Value").Value = value
        End Set
    End Property

    Friend Property Height() As Integer
        Get
            If FormatCommand.DocumentState.IsHeightSet Then
                Return TopMargin
            Else 'default값
                Return 2
            End If
        End Get
        Set(ByVal value As Integer)
            TopMargin = value
            FormatCommand.Dte.Properties("OptionEditor", "FixPreviewPrinter").Item("Value").Value = value
        End Set
    End Property

    Friend Property Offset() As Integer
        Get
            If FormatCommand.DocumentState.IsOffsetSet Then
                Return BottomMargin
            Else 'default값
                Return 2
            End If
        End Get
        Set(ByVal value As Integer)
            BottomMargin = value
            FormatCommand.Dte.Properties("OptionEditor", "AllPrint").Item("Value").Value = value
        End Set
    End Property

    Friend Property Flags() As Integer
        Get
            Return LineSpacing
        End Get
        Set(ByVal value As Integer)
            LineSpacing = value
            FormatCommand.Dte.Properties("OptionEditor", "IgnoreError").Item("Value").Value = value
        End Set
    End Property

    Friend Property Margin() As Integer
        Get
            Return ColumnCount
        End Get
        Set(ByVal value As Integer)
            ColumnCount = value
            FormatCommand.Dte.Properties("OptionEditor", "PrintMode").Item("Value").Value = value
        End Set
    End Property


End Class
End Namespace
