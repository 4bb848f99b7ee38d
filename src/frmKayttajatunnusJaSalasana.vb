Public Class frmKayttajatunnusJaSalasana

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click
        gPeruuta = False
        ' Ends the dialog without disposing the form, so the caller can still read the entered
        ' values; Hide would leave the main window disabled under Mono.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdPeruuta_Click(sender As Object, e As EventArgs) Handles cmdPeruuta.Click
        ' The flag is set before closing so the caller sees a cancel.
        gPeruuta = True
        Me.Close()
    End Sub

    Private Sub txtSalasana_TextChanged(sender As Object, e As EventArgs) Handles txtSalasana.TextChanged

    End Sub

    Private Sub txtKayttajatunnus_TextChanged(sender As Object, e As EventArgs) Handles txtKayttajatunnus.TextChanged

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub frmKayttajatunnusJaSalasana_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

End Class
