<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNoutorajaus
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
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optNoutamattomat = New System.Windows.Forms.RadioButton()
        Me.optKaikki = New System.Windows.Forms.RadioButton()
        Me.chkAikarajaus = New System.Windows.Forms.CheckBox()
        Me.dateAlkaen = New System.Windows.Forms.DateTimePicker()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.datePaattyen = New System.Windows.Forms.DateTimePicker()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdPeruuta = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optNoutamattomat)
        Me.GroupBox1.Controls.Add(Me.optKaikki)
        Me.GroupBox1.Location = New System.Drawing.Point(36, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(433, 111)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Mitkä saapuneet verkkolaskut noudetaan?"
        '
        'optNoutamattomat
        '
        Me.optNoutamattomat.AutoSize = True
        Me.optNoutamattomat.Checked = True
        Me.optNoutamattomat.Location = New System.Drawing.Point(41, 64)
        Me.optNoutamattomat.Name = "optNoutamattomat"
        Me.optNoutamattomat.Size = New System.Drawing.Size(233, 21)
        Me.optNoutamattomat.TabIndex = 1
        Me.optNoutamattomat.TabStop = True
        Me.optNoutamattomat.Text = "ne, joita ei ole aiemmin noudettu"
        Me.optNoutamattomat.UseVisualStyleBackColor = True
        '
        'optKaikki
        '
        Me.optKaikki.AutoSize = True
        Me.optKaikki.Location = New System.Drawing.Point(41, 37)
        Me.optKaikki.Name = "optKaikki"
        Me.optKaikki.Size = New System.Drawing.Size(64, 21)
        Me.optKaikki.TabIndex = 0
        Me.optKaikki.Text = "kaikki"
        Me.optKaikki.UseVisualStyleBackColor = True
        '
        'chkAikarajaus
        '
        Me.chkAikarajaus.AutoSize = True
        Me.chkAikarajaus.Location = New System.Drawing.Point(41, 175)
        Me.chkAikarajaus.Name = "chkAikarajaus"
        Me.chkAikarajaus.Size = New System.Drawing.Size(204, 21)
        Me.chkAikarajaus.TabIndex = 1
        Me.chkAikarajaus.Text = "lisäksi eräpäivän aikarajaus"
        Me.chkAikarajaus.UseVisualStyleBackColor = True
        '
        'dateAlkaen
        '
        Me.dateAlkaen.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.dateAlkaen.Location = New System.Drawing.Point(90, 214)
        Me.dateAlkaen.Name = "dateAlkaen"
        Me.dateAlkaen.Size = New System.Drawing.Size(132, 22)
        Me.dateAlkaen.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(238, 219)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(13, 17)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "-"
        '
        'datePaattyen
        '
        Me.datePaattyen.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.datePaattyen.Location = New System.Drawing.Point(264, 214)
        Me.datePaattyen.Name = "datePaattyen"
        Me.datePaattyen.Size = New System.Drawing.Size(126, 22)
        Me.datePaattyen.TabIndex = 4
        '
        'cmdOK
        '
        Me.cmdOK.Location = New System.Drawing.Point(41, 279)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(85, 39)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'cmdPeruuta
        '
        Me.cmdPeruuta.Location = New System.Drawing.Point(137, 279)
        Me.cmdPeruuta.Name = "cmdPeruuta"
        Me.cmdPeruuta.Size = New System.Drawing.Size(85, 39)
        Me.cmdPeruuta.TabIndex = 6
        Me.cmdPeruuta.Text = "&Peruuta"
        Me.cmdPeruuta.UseVisualStyleBackColor = True
        '
        'frmNoutorajaus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(538, 350)
        Me.Controls.Add(Me.cmdPeruuta)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.datePaattyen)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.dateAlkaen)
        Me.Controls.Add(Me.chkAikarajaus)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "frmNoutorajaus"
        Me.Text = "Apix Vastaanota -palvelun rajaukset"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optNoutamattomat As System.Windows.Forms.RadioButton
    Friend WithEvents optKaikki As System.Windows.Forms.RadioButton
    Friend WithEvents chkAikarajaus As System.Windows.Forms.CheckBox
    Friend WithEvents dateAlkaen As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents datePaattyen As System.Windows.Forms.DateTimePicker
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdPeruuta As System.Windows.Forms.Button
End Class
