Public Class frmNoutorajaus

   Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
      gPeruuta = False
      ' Ends the dialog without disposing the form, which keeps its choices for the caller; Hide
      ' would leave the main window disabled under Mono.
      DialogResult = DialogResult.OK
   End Sub

   Private Sub cmdPeruuta_Click(sender As Object, e As EventArgs) Handles cmdPeruuta.Click
      gPeruuta = True
      Close()
   End Sub

   Private Sub frmNoutorajaus_Load(sender As Object, e As EventArgs) Handles MyBase.Load

   End Sub
End Class
