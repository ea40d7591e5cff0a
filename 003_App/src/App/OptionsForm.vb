Namespace App
Partial Class OptionsForm

End Class
End Namespace
