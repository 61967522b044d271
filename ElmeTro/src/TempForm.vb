''' <summary>
''' Form with an empty load handler and no other behaviour.
''' </summary>
Public Class TempForm

    Private Sub TempForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
