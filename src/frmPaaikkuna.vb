' Main window logic that picks a test or production environment, lists the companies that have
' credential files in the folder from AinHakesto(), and reads those credentials per business ID.
' The Load handler sets the global environment flags before filling the list, and the radio-button
' handlers keep gTesti and gYmparisto in step with the user's choice. When the program is started
' by another program, the list fill also picks the company given in the globals and then either
' raises the send button's click or writes an error note and ends the process. Credential files
' are named "<id>.idt" for production and "testi-<id>.idt" for test, and this prefix rule is
' shared by the list and the three reader functions.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.IO
Imports System.IO.Compression

Partial Class frmPaaikkuna
    Public Structure typeIDt    'API transferID -tiedot
        Public transferKey As String
        Public transferId As String
        Public uniqueCompanyId As String
    End Structure

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles cmdApixLahetaEsittely.Click
        ' Opens the page in the system's default browser; no check is made that a browser exists.
        System.Diagnostics.Process.Start("https://taldania.example/finvoice-verkkolaskut-kun-apix-operoi/")
    End Sub
    Private Async Sub cmdRekisteroidy_Click(sender As Object, e As EventArgs)
        MsgBox("TÄMÄ TOIMINTO EI OLE VIELÄKÄÄN TOIMINNASSA, koska tarvitaan kolmenpään " & vbCrLf &
        "yhteistoimintaa (Apix, Taldania, Jotakin), " & vbCrLf &
        "jotta haku (GET) toimisi yhdellä jotakin-kutsulla, ja taas kerran " & vbCrLf &
        "Asteristo hämmästelee maailman menoa ")
        Exit Sub
    End Sub

    Private Sub frmPaaikkuna_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' When started by another program, gParams(4) chooses the environment, so "testi" means
        ' test and any other value means production; a manual start always begins in production.
        If versio.gKaynnistettyMuustaTaldaniaOhjelmasta Then
            lblOdota.Top = 0
            lblOdota.Left = 0
            lblOdota.Visible = True
            lblKomentorivi.Text = gkomentorivi
            lblKomentorivi.Visible = True
            If versio.gParams(4) = "testi" Then
                ' Setting Checked raises the matching CheckedChanged handler if the state changes,
                ' and that handler sets the same globals.
                optTesti.Checked = True
                gTesti = True
                gYmparisto = "testi"
            Else
                optTuotanto.Checked = True
                gTesti = False
                gYmparisto = "tuotanto"
            End If
        Else
            optTuotanto.Checked = True
            gTesti = False
            gYmparisto = "tuotanto"

        End If
        ' The directory is created before TaytaLstYritykset, because Directory.GetFiles throws on
        ' a missing folder.
        versio.VersioAseta()
        Me.Text = "EvriVo   (c) Lannenex Oy Synonor  " & gVersioPvm
        If Not Directory.Exists(AinHakesto()) Then Directory.CreateDirectory(AinHakesto())
        TaytaLstYritykset()
    End Sub
    Private Async Sub Button2_Click(sender As Object, e As EventArgs)
        MsgBox("FinVoiceLaskut sovelluksessa on nyt sisäänrakennettu minimaalinen linkkien ylläpito ")
        Exit Sub
    End Sub


    Private Async Sub Button3_Click(sender As Object, e As EventArgs)
        MsgBox("TÄMÄ TOIMINTO EI OLE VIELÄKÄÄN TOIMINNASSA, " & vbCrLf &
               "(UUSI Apix-toiminto toteutettanee FinVoiceApix-sovelluksessa ")
        Exit Sub
    End Sub
    Private Async Sub Button4_Click(sender As Object, e As EventArgs)
        MsgBox("TÄMÄ TOIMINTO EI OLE VIELÄKÄÄN TOIMINNASSA (UUSI Apix-toiminto)")
        Exit Sub
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles cmdApixVerkkokauppa.Click
        ' The radio button, not gTesti, decides which web shop opens, although both normally
        ' agree.
        If optTesti.Checked Then
            System.Diagnostics.Process.Start("https://test-webshop.apix.fi/webshop")
        Else
            System.Diagnostics.Process.Start("https://laskumappi.fi/#/login")
        End If
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles cmdRekisteroidy.Click
        If optTesti.Checked Then
            System.Diagnostics.Process.Start("https://test-registration.apix.fi")
        Else
            System.Diagnostics.Process.Start("https://registration.apix.fi")
        End If
    End Sub
    Private Async Sub Button6_Click(sender As Object, e As EventArgs)
    End Sub

    Private Async Sub cmdTunnistauduKayttajana_Click(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' The three Lue functions build the same path, so gTesti must already match the wanted
    ''' environment; for example, test with ID 1234567-8 reads "testi-1234567-8.idt". A missing file
    ''' throws FileNotFoundException, and a file with too few lines throws IndexOutOfRangeException.
    ''' </summary>
    Function LueTransferKey(ytunnus As String) As String
        Dim paamaaritysString As String = ""
        Dim paamaaritykset() As String
        Dim hf As String '  Hakemisto+tiedostonimi
        If gTesti Then
            hf = AinHakesto() & "testi-" & ytunnus & ".idt"
        Else
            hf = AinHakesto() & ytunnus & ".idt"
        End If
        paamaaritykset = File.ReadAllLines(hf)
        paamaaritysString = paamaaritykset(1)
        Return paamaaritysString
    End Function
    Function LueTransferId(ytunnus As String) As String
        Dim paamaaritysString As String = ""
        Dim paamaaritykset() As String
        Dim hf As String '  Hakemisto+tiedostonimi
        If gTesti Then
            hf = AinHakesto() & "testi-" & ytunnus & ".idt"
        Else
            hf = AinHakesto() & ytunnus & ".idt"
        End If
        paamaaritykset = File.ReadAllLines(hf)
        paamaaritysString = paamaaritykset(0)
        Return paamaaritysString
    End Function
    Function LueUniqueCompanyId(ytunnus As String) As String
        Dim paamaaritysString As String = ""
        Dim paamaaritykset() As String
        Dim hf As String '  Hakemisto+tiedostonimi
        If gTesti Then
            hf = AinHakesto() & "testi-" & ytunnus & ".idt"
        Else
            hf = AinHakesto() & ytunnus & ".idt"
        End If
        paamaaritykset = File.ReadAllLines(hf)
        paamaaritysString = paamaaritykset(2)
        Return paamaaritysString
    End Function

    Private Async Sub cmdLahetaInvoiceZIP_Click(sender As Object, e As EventArgs)
    End Sub

    Private Sub cmdSelaaLahetettava_Click(sender As Object, e As EventArgs) Handles cmdSelaaLahetettava.Click
        Dim OpenFileDialog1 As New OpenFileDialog()
        Dim hak As String
        ' The dialog starts in the folder fe_PaljasHakemisto returns for the current path if that
        ' folder exists, and otherwise in the program's folder.
        If Directory.Exists(fe_PaljasHakemisto(txtLahetettavaZIP.Text)) Then
            hak = fe_PaljasHakemisto(txtLahetettavaZIP.Text)
        Else
            hak = Application.StartupPath
        End If
        OpenFileDialog1.InitialDirectory = hak
        OpenFileDialog1.Filter = "Kaikki tiedostot (*.*)|*.*"
        OpenFileDialog1.FilterIndex = 1
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            txtLahetettavaZIP.Text = OpenFileDialog1.FileName
        End If
    End Sub

    Private Async Sub cmdVastaanotaLista_Click(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the .idt files of the current environment only, shown as "id / name".
    ''' </summary>
    Sub TaytaLstYritykset(Optional optista As String = "")
        lstYtunnus.Items.Clear()
        Dim tiedostot() As String = System.IO.Directory.GetFiles(AinHakesto(), "*.idt")
        For Each sFileName As String In tiedostot
            ' The file's name without its folder, whatever separator the folder ends with.
            Dim f As String = Path.GetFileName(sFileName)
            ' Only files whose prefix matches gTesti are kept, so test and production companies
            ' never mix in the list.
            If (f.StartsWith("testi-") And gTesti) Or (Not f.StartsWith("testi-") And Not gTesti) Then
                Dim yt As String
                If f.StartsWith("testi-") Then
                    ' The "testi-" prefix (6 characters) and ".idt" (4) are removed;
                    ' "testi-1234567-8.idt" is 19 long, so Substring(6, 9) gives "1234567-8".
                    yt = f.Substring(6, f.Length - 10) '6+4
                Else
                    yt = f.Substring(0, f.Length - 4)
                End If
                Dim nimi As String
                ' The display name comes from a sibling .nim file with the same base name, or from
                ' a placeholder text when it is absent.
                Dim ytunninimitiedosto As String = sFileName.Substring(0, sFileName.Length - 4) & ".nim"
                If File.Exists(ytunninimitiedosto) Then
                    nimi = System.IO.File.ReadAllText(ytunninimitiedosto)
                Else
                    nimi = "yrityksen nimi määrittelemättä"
                End If
                lstYtunnus.Items.Add(yt & " / " & nimi)
            End If
        Next

        If versio.gKaynnistettyMuustaTaldaniaOhjelmasta Then
            If lstYtunnus.Items.Count > 0 Then lstYtunnus.SelectedIndex = 0
            Dim i As Integer
            Dim loytyi As Boolean = False

            ' Each item is selected in turn until one starts with gYtunnus, which is a prefix
            ' match on the "id / name" text; every selection change also fires
            ' lstYtunnus_SelectedIndexChanged.
            For i = 0 To lstYtunnus.Items.Count - 1
                lstYtunnus.SelectedIndex = i
                If lstYtunnus.Text.StartsWith(globalit.gYtunnus) Then
                    lstYtunnus.SelectedIndex = i
                    loytyi = True
                    Exit For
                End If
            Next
            If Not loytyi Then

                ' If the company is not found, a notice is written to the path in gParams(2), so
                ' the calling program can read why, after any old file there is deleted.
                lblStatus.Text = "D2/Tutkitaan, onko tiedostoa: " & versio.gParams(2)
                If System.IO.File.Exists(versio.gParams(2)) Then
                    lblStatus.Text = "D2/On. Poistetaan tiedosto: " & versio.gParams(2)
                    Kill(versio.gParams(2))
                    lblStatus.Text = "D2/Poistettu tiedosto: " & versio.gParams(2)
                End If

                System.IO.File.WriteAllText(versio.gParams(2), "Y-tunnusta " & globalit.gYtunnus & " ei ole rekisteröity Asteriin ja/tai Apixiin " & globalit.gYmparisto & "puolelle!")
                ' A second copy of the notice goes under <environment>\lahetetyt\<id>\~eirek.tmp
                ' and is opened with its associated application before End stops the whole
                ' process.
                Dim hak As String = globalit.AinHakesto() & globalit.gYmparisto & "\lahetetyt\" & globalit.gYtunnus & "\~eirek.tmp"
                lblStatus.Text = "D3/Tutkitaan, onko tiedostoa: " & hak
                If System.IO.File.Exists(hak) Then
                    lblStatus.Text = "D3/On. poistetaan tiedosto: " & hak
                    Kill(hak)
                    lblStatus.Text = "D3/On. poistettu tiedosto: " & hak
                End If

                System.IO.File.WriteAllText(hak, "Y-tunnusta " & globalit.gYtunnus & " ei ole rekisteröity Asteriin ja/tai Apixiin " & globalit.gYmparisto & "puolelle!")
                Process.Start(hak)
                End 'Komentorivillä annettua yritystä ei löytynyt .idt-tiedoston avulla. -Keskeytetään toiminta.

            End If

            ' When the company is found, the zip path from the globals is set and the send
            ' button's click is raised, with no user action.
            txtLahetettavaZIP.Text = globalit.gKokoLaskunZippi
            cmdLahetaInvoiceZIP.PerformClick()
        End If
    End Sub


    Private Sub optTuotanto_CheckedChanged(sender As Object, e As EventArgs) Handles optTuotanto.CheckedChanged
        If optTuotanto.Checked Then
            gTesti = False
            gYmparisto = "tuotanto"
        End If
        ' When started by another program the list is not refilled here, so the automatic
        ' selection and send run only once, from Load.
        If Not gKaynnistettyMuustaTaldaniaOhjelmasta Then
            TaytaLstYritykset("optista")
        End If
    End Sub

    Private Sub optTesti_CheckedChanged(sender As Object, e As EventArgs) Handles optTesti.CheckedChanged
        If optTesti.Checked Then
            gTesti = True
            gYmparisto = "testi"
        End If
        If Not gKaynnistettyMuustaTaldaniaOhjelmasta Then
            TaytaLstYritykset("optista")
        End If
    End Sub
    Private Sub Button3_Click_1(sender As Object, e As EventArgs)
    End Sub

    Private Sub lstYtunnus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstYtunnus.SelectedIndexChanged
        ' Any selection change, including those made by the search loop, disables the web shop
        ' button.
        cmdApixVerkkokauppa.Enabled = False
    End Sub
End Class
