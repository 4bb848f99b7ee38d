<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPaaikkuna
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPaaikkuna))
        Me.cmdApixLahetaEsittely = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.optTesti = New System.Windows.Forms.RadioButton()
        Me.optTuotanto = New System.Windows.Forms.RadioButton()
        Me.lstYtunnus = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdApixVerkkokauppa = New System.Windows.Forms.Button()
        Me.cmdRekisteroidy = New System.Windows.Forms.Button()
        Me.cmdNoudaTransferID = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.cmdKatsoPostimerkkisaldo = New System.Windows.Forms.Button()
        Me.txtLahetettavaZIP = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmdSelaaLahetettava = New System.Windows.Forms.Button()
        Me.lblOdota = New System.Windows.Forms.Label()
        Me.cmdVastaanotaLista = New System.Windows.Forms.Button()
        Me.cmdLahetaInvoiceZIP = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblKomentorivi = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdApixLahetaEsittely
        '
        Me.cmdApixLahetaEsittely.Location = New System.Drawing.Point(34, 83)
        Me.cmdApixLahetaEsittely.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdApixLahetaEsittely.Name = "cmdApixLahetaEsittely"
        Me.cmdApixLahetaEsittely.Size = New System.Drawing.Size(228, 37)
        Me.cmdApixLahetaEsittely.TabIndex = 0
        Me.cmdApixLahetaEsittely.Text = "Apix Lähetä -palvelun esittely"
        Me.cmdApixLahetaEsittely.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optTesti)
        Me.GroupBox1.Controls.Add(Me.optTuotanto)
        Me.GroupBox1.Location = New System.Drawing.Point(17, 15)
        Me.GroupBox1.Margin = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Padding = New System.Windows.Forms.Padding(2)
        Me.GroupBox1.Size = New System.Drawing.Size(195, 46)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Ympäristö"
        '
        'optTesti
        '
        Me.optTesti.AutoSize = True
        Me.optTesti.Location = New System.Drawing.Point(123, 17)
        Me.optTesti.Margin = New System.Windows.Forms.Padding(2)
        Me.optTesti.Name = "optTesti"
        Me.optTesti.Size = New System.Drawing.Size(48, 17)
        Me.optTesti.TabIndex = 1
        Me.optTesti.Text = "Testi"
        Me.optTesti.UseVisualStyleBackColor = True
        '
        'optTuotanto
        '
        Me.optTuotanto.AutoSize = True
        Me.optTuotanto.Checked = True
        Me.optTuotanto.Location = New System.Drawing.Point(25, 17)
        Me.optTuotanto.Margin = New System.Windows.Forms.Padding(2)
        Me.optTuotanto.Name = "optTuotanto"
        Me.optTuotanto.Size = New System.Drawing.Size(68, 17)
        Me.optTuotanto.TabIndex = 0
        Me.optTuotanto.TabStop = True
        Me.optTuotanto.Text = "Tuotanto"
        Me.optTuotanto.UseVisualStyleBackColor = True
        '
        'lstYtunnus
        '
        Me.lstYtunnus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lstYtunnus.FormattingEnabled = True
        Me.lstYtunnus.Location = New System.Drawing.Point(323, 31)
        Me.lstYtunnus.Margin = New System.Windows.Forms.Padding(2)
        Me.lstYtunnus.Name = "lstYtunnus"
        Me.lstYtunnus.Size = New System.Drawing.Size(374, 21)
        Me.lstYtunnus.TabIndex = 6
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(313, 15)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Y-tunnus"
        '
        'cmdApixVerkkokauppa
        '
        Me.cmdApixVerkkokauppa.Enabled = False
        Me.cmdApixVerkkokauppa.Location = New System.Drawing.Point(323, 136)
        Me.cmdApixVerkkokauppa.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdApixVerkkokauppa.Name = "cmdApixVerkkokauppa"
        Me.cmdApixVerkkokauppa.Size = New System.Drawing.Size(256, 40)
        Me.cmdApixVerkkokauppa.TabIndex = 9
        Me.cmdApixVerkkokauppa.Text = "Osta verkkopostimerkkejä Apix Verkkokaupasta"
        Me.cmdApixVerkkokauppa.UseVisualStyleBackColor = True
        '
        'cmdRekisteroidy
        '
        Me.cmdRekisteroidy.Location = New System.Drawing.Point(34, 136)
        Me.cmdRekisteroidy.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdRekisteroidy.Name = "cmdRekisteroidy"
        Me.cmdRekisteroidy.Size = New System.Drawing.Size(228, 40)
        Me.cmdRekisteroidy.TabIndex = 10
        Me.cmdRekisteroidy.Text = "Rekisteröi uusi käyttäjäyritys Apix:ille"
        Me.cmdRekisteroidy.UseVisualStyleBackColor = True
        '
        'cmdNoudaTransferID
        '
        Me.cmdNoudaTransferID.Location = New System.Drawing.Point(34, 193)
        Me.cmdNoudaTransferID.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdNoudaTransferID.Name = "cmdNoudaTransferID"
        Me.cmdNoudaTransferID.Size = New System.Drawing.Size(228, 38)
        Me.cmdNoudaTransferID.TabIndex = 8
        Me.cmdNoudaTransferID.Text = "Lisää uusi käyttäjäyritys Asteriin"
        Me.cmdNoudaTransferID.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'cmdKatsoPostimerkkisaldo
        '
        Me.cmdKatsoPostimerkkisaldo.BackColor = System.Drawing.SystemColors.Control
        Me.cmdKatsoPostimerkkisaldo.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdKatsoPostimerkkisaldo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdKatsoPostimerkkisaldo.Location = New System.Drawing.Point(323, 80)
        Me.cmdKatsoPostimerkkisaldo.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdKatsoPostimerkkisaldo.Name = "cmdKatsoPostimerkkisaldo"
        Me.cmdKatsoPostimerkkisaldo.Size = New System.Drawing.Size(256, 40)
        Me.cmdKatsoPostimerkkisaldo.TabIndex = 6
        Me.cmdKatsoPostimerkkisaldo.Text = "Katso verkkopostimerkkien saldo"
        Me.cmdKatsoPostimerkkisaldo.UseVisualStyleBackColor = False
        '
        'txtLahetettavaZIP
        '
        Me.txtLahetettavaZIP.Location = New System.Drawing.Point(323, 246)
        Me.txtLahetettavaZIP.Margin = New System.Windows.Forms.Padding(2)
        Me.txtLahetettavaZIP.Name = "txtLahetettavaZIP"
        Me.txtLahetettavaZIP.Size = New System.Drawing.Size(325, 20)
        Me.txtLahetettavaZIP.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(321, 217)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(199, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Lähetettävä ZIPattu verkkolaskuaineisto"
        '
        'cmdSelaaLahetettava
        '
        Me.cmdSelaaLahetettava.Location = New System.Drawing.Point(652, 244)
        Me.cmdSelaaLahetettava.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdSelaaLahetettava.Name = "cmdSelaaLahetettava"
        Me.cmdSelaaLahetettava.Size = New System.Drawing.Size(56, 23)
        Me.cmdSelaaLahetettava.TabIndex = 11
        Me.cmdSelaaLahetettava.Text = "Selaa.."
        Me.cmdSelaaLahetettava.UseVisualStyleBackColor = True
        '
        'lblOdota
        '
        Me.lblOdota.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblOdota.Location = New System.Drawing.Point(712, 108)
        Me.lblOdota.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblOdota.Name = "lblOdota"
        Me.lblOdota.Size = New System.Drawing.Size(733, 431)
        Me.lblOdota.TabIndex = 12
        Me.lblOdota.Text = "Odota. Lähetys käynnissä..."
        Me.lblOdota.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblOdota.Visible = False
        '
        'cmdVastaanotaLista
        '
        Me.cmdVastaanotaLista.Image = My.Resources.Resources.Receive_arrow_green_small
        Me.cmdVastaanotaLista.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdVastaanotaLista.Location = New System.Drawing.Point(323, 378)
        Me.cmdVastaanotaLista.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdVastaanotaLista.Name = "cmdVastaanotaLista"
        Me.cmdVastaanotaLista.Padding = New System.Windows.Forms.Padding(38, 0, 38, 0)
        Me.cmdVastaanotaLista.Size = New System.Drawing.Size(256, 41)
        Me.cmdVastaanotaLista.TabIndex = 10
        Me.cmdVastaanotaLista.Text = "Vastaanota verkkolaskuja"
        Me.cmdVastaanotaLista.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdVastaanotaLista.UseVisualStyleBackColor = True
        '
        'cmdLahetaInvoiceZIP
        '
        Me.cmdLahetaInvoiceZIP.Image = My.Resources.Resources.Send_arrow_red_small
        Me.cmdLahetaInvoiceZIP.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.cmdLahetaInvoiceZIP.Location = New System.Drawing.Point(323, 278)
        Me.cmdLahetaInvoiceZIP.Margin = New System.Windows.Forms.Padding(2)
        Me.cmdLahetaInvoiceZIP.Name = "cmdLahetaInvoiceZIP"
        Me.cmdLahetaInvoiceZIP.Padding = New System.Windows.Forms.Padding(38, 0, 38, 0)
        Me.cmdLahetaInvoiceZIP.Size = New System.Drawing.Size(256, 42)
        Me.cmdLahetaInvoiceZIP.TabIndex = 5
        Me.cmdLahetaInvoiceZIP.Text = "Lähetä verkkolaskut"
        Me.cmdLahetaInvoiceZIP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdLahetaInvoiceZIP.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(31, 436)
        Me.lblStatus.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(21, 13)
        Me.lblStatus.TabIndex = 13
        Me.lblStatus.Text = "Ok"
        '
        'lblKomentorivi
        '
        Me.lblKomentorivi.AutoSize = True
        Me.lblKomentorivi.Location = New System.Drawing.Point(31, 464)
        Me.lblKomentorivi.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblKomentorivi.Name = "lblKomentorivi"
        Me.lblKomentorivi.Size = New System.Drawing.Size(72, 13)
        Me.lblKomentorivi.TabIndex = 14
        Me.lblKomentorivi.Text = "lblKomentorivi"
        Me.lblKomentorivi.Visible = False
        '
        'frmPaaikkuna
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(738, 499)
        Me.Controls.Add(Me.lblKomentorivi)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblOdota)
        Me.Controls.Add(Me.cmdApixLahetaEsittely)
        Me.Controls.Add(Me.cmdApixVerkkokauppa)
        Me.Controls.Add(Me.cmdVastaanotaLista)
        Me.Controls.Add(Me.cmdSelaaLahetettava)
        Me.Controls.Add(Me.cmdRekisteroidy)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtLahetettavaZIP)
        Me.Controls.Add(Me.cmdKatsoPostimerkkisaldo)
        Me.Controls.Add(Me.cmdLahetaInvoiceZIP)
        Me.Controls.Add(Me.cmdNoudaTransferID)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lstYtunnus)
        Me.Controls.Add(Me.GroupBox1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "frmPaaikkuna"
        Me.Text = "EvriVo"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdApixLahetaEsittely As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents optTesti As RadioButton
    Friend WithEvents optTuotanto As RadioButton
    Friend WithEvents lstYtunnus As ComboBox
    Friend WithEvents Label1 As Label
    Friend WithEvents cmdApixVerkkokauppa As Button
    Friend WithEvents cmdNoudaTransferID As Button
    Friend WithEvents cmdRekisteroidy As Button
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents cmdLahetaInvoiceZIP As Button
    Friend WithEvents cmdKatsoPostimerkkisaldo As Button
    Friend WithEvents txtLahetettavaZIP As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cmdSelaaLahetettava As Button
    Friend WithEvents cmdVastaanotaLista As Button
    Friend WithEvents lblOdota As Label
    Friend WithEvents lblStatus As Label
    Friend WithEvents lblKomentorivi As Label
End Class
