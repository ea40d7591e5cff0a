Option Strict On
Option Explicit On 

Namespace App
Friend Class HelpForm

	''' <summary>
	''' Opens the help file in the Help folder next to the assembly, with this form as its parent
	''' window; the nTopic value is used only when Nav is TopicId.
	''' </summary>
	Friend Sub ShowHelpTopic(Optional ByVal Nav As HelpNavigator = HelpNavigator.TableOfContents, Optional ByVal nTopic As Integer = 1)
        Dim sPath As String

		sPath = System.IO.Path.Combine(FormatCommand.GetAssemblyDirectory(), "Help/BelveNexHelp.CHM")

		' The other navigators are shown without a topic parameter, so nTopic is ignored for them.
		If Nav = HelpNavigator.TopicId Then
			System.Windows.Forms.Help.ShowHelp(Me, sPath, Nav, nTopic)
		Else
			System.Windows.Forms.Help.ShowHelp(Me, sPath, Nav)
		End If

	End Sub

	Friend Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	''' <summary>
	''' The Load handler does nothing.
	''' </summary>
	Private Sub frmHelpGeneric_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

	End Sub
End Class
End Namespace
