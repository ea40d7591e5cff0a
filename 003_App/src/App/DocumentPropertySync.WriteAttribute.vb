Option Explicit On
Imports System.Xml

Namespace App
Partial Friend Class DocumentPropertySync
    ''' <summary>
    ''' Sets one attribute on the node at strNodePath, creating that node when the path matches
    ''' nothing. The ByRef parameters are only read here. Failures are caught and not rethrown, so
    ''' callers such as UpdateEntryValue and ApplyFontSettings carry on after a failed write.
    ''' </summary>
    Friend Sub WriteAttribute(ByRef strNodePath As String, ByRef strAttributeName As String, ByRef varValue As Object)
        Dim strResult As String = ""
        Try
            FormatCommand.Logger.BeginAction(StringTable.ReadString(29123), StringTable.ReadString(35565), "")
            Dim parentElement As Xml.XmlElement = Nothing
            Dim strMessage As String = StringTable.ReadString(35586) & strNodePath & StringTable.ReadString(35611) & strAttributeName & StringTable.ReadString(35611) & varValue & StringTable.ReadString(35620)
            FormatCommand.Logger.AppendLog(strMessage)
            FormatCommand.Logger.WriteEntry(StringTable.ReadString(29123), StringTable.ReadString(35565), String.Format(StringTable.ReadString(35542), strNodePath, strAttributeName, varValue))
            ' 1. Find Node
            Dim child As Xml.XmlElement = CType(FormatCommand.PageDocument.SelectSingleNode(strNodePath), Xml.XmlElement)
            ' If the path matches a node that is not an XmlElement, the CType above throws, and
            ' the Catch at the end logs it.
            If child Is Nothing Then
                FormatCommand.Logger.AppendLog(StringTable.ReadString(35625) & strNodePath & StringTable.ReadString(35658))
                ' GetOrCreateElement sets parentElement to the node at the path without its last
                ' segment. For "a/b/c" the new element c is appended under a/b in whichever Case
                ' runs below. When the node already exists, parentElement stays Nothing, so an
                ' existing node is never appended again.
                child = GetOrCreateElement(strNodePath, parentElement)
            End If
            ' Only Int32, Decimal and Double are written in invariant form, so 1.5 is stored as
            ' "1.5", never "1,5". Long, Short and Single go to Case Else, where CStr uses the
            ' current culture.
            Select Case VarType(varValue)
                ' A Boolean is stored as the name GetOrientationName returns, not as True or
                ' False.
                Case VariantType.Boolean : child.SetAttribute(strAttributeName, GetOrientationName(CBool(varValue))) : If Not parentElement Is Nothing Then parentElement.AppendChild(child)
                Case VariantType.Integer : child.SetAttribute(strAttributeName, (CType(varValue, Integer)).ToString(System.Globalization.CultureInfo.InvariantCulture)) : If Not parentElement Is Nothing Then parentElement.AppendChild(child)
                Case VariantType.Decimal : child.SetAttribute(strAttributeName, (CType(varValue, Decimal)).ToString(System.Globalization.CultureInfo.InvariantCulture)) : If Not parentElement Is Nothing Then parentElement.AppendChild(child)
                Case VariantType.Double : child.SetAttribute(strAttributeName, (CType(varValue, Double)).ToString(System.Globalization.CultureInfo.InvariantCulture)) : If Not parentElement Is Nothing Then parentElement.AppendChild(child)
                Case Else : child.SetAttribute(strAttributeName, CStr(varValue)) : If Not parentElement Is Nothing Then parentElement.AppendChild(child)
            End Select
        Catch ex As Exception
            ' Logs the path, attribute name, value and full exception text. Nothing is rethrown.
            FormatCommand.Logger.AppendLog(StringTable.ReadString(35687) & strNodePath & StringTable.ReadString(35833) & strAttributeName & StringTable.ReadString(35870) & varValue.ToString() & StringTable.ReadString(35903) & ex.ToString())
        End Try
    End Sub
End Class
End Namespace
