<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKayttajatunnusJaSalasana
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtKayttajatunnus = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtSalasana = New System.Windows.Forms.TextBox()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdPeruuta = New System.Windows.Forms.Button()
        Me.txtYtunnus = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtYrityksenNimi = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(29, 159)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 17)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "...käyttäjätunnus"
        '
        'txtKayttajatunnus
        '
        Me.txtKayttajatunnus.Location = New System.Drawing.Point(146, 157)
        Me.txtKayttajatunnus.Name = "txtKayttajatunnus"
        Me.txtKayttajatunnus.Size = New System.Drawing.Size(212, 22)
        Me.txtKayttajatunnus.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(29, 193)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(77, 17)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "...salasana"
        '
        'txtSalasana
        '
        Me.txtSalasana.Location = New System.Drawing.Point(146, 188)
        Me.txtSalasana.Name = "txtSalasana"
        Me.txtSalasana.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtSalasana.Size = New System.Drawing.Size(212, 22)
        Me.txtSalasana.TabIndex = 3
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(150, 247)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(99, 42)
        Me.cmdOK.TabIndex = 4
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdPeruuta
        '
        Me.cmdPeruuta.Location = New System.Drawing.Point(264, 247)
        Me.cmdPeruuta.Name = "cmdPeruuta"
        Me.cmdPeruuta.Size = New System.Drawing.Size(94, 42)
        Me.cmdPeruuta.TabIndex = 5
        Me.cmdPeruuta.Text = "&Peruuta"
        Me.cmdPeruuta.UseVisualStyleBackColor = True
        '
        'txtYtunnus
        '
        Me.txtYtunnus.Location = New System.Drawing.Point(146, 32)
        Me.txtYtunnus.Name = "txtYtunnus"
        Me.txtYtunnus.Size = New System.Drawing.Size(212, 22)
        Me.txtYtunnus.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 34)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 17)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Y-tunnus"
        '
        'txtYrityksenNimi
        '
        Me.txtYrityksenNimi.Location = New System.Drawing.Point(146, 60)
        Me.txtYrityksenNimi.Name = "txtYrityksenNimi"
        Me.txtYrityksenNimi.Size = New System.Drawing.Size(212, 22)
        Me.txtYrityksenNimi.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(29, 62)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(95, 17)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Yrityksen nimi"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(29, 130)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(158, 17)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Apixille määrittelemäsi..."
        '
        'frmKayttajatunnusJaSalasana
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(471, 321)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtYrityksenNimi)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtYtunnus)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.cmdPeruuta)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtSalasana)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtKayttajatunnus)
        Me.Controls.Add(Me.Label1)
        Me.Name = "frmKayttajatunnusJaSalasana"
        Me.Text = "Luo uusi yritys EvriVo-ohjelmaan"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKayttajatunnus As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSalasana As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdPeruuta As System.Windows.Forms.Button
    Friend WithEvents txtYtunnus As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtYrityksenNimi As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
End Class
