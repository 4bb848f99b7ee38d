Public Class frmNoutorajaus

   Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
      gPeruuta = False
      ' Hide, not Close, keeps the form and its choices for the caller.
      Hide()
   End Sub

   Private Sub cmdPeruuta_Click(sender As Object, e As EventArgs) Handles cmdPeruuta.Click
      gPeruuta = True
      Close()
   End Sub

   Private Sub frmNoutorajaus_Load(sender As Object, e As EventArgs) Handles MyBase.Load

   End Sub
End Class
