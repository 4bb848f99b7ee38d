' Prepares the application at startup from its command-line arguments, before the main window
' opens. When an argument is given, its first value is split on semicolons into versio.gParams,
' which sets the environment and test flag. When the second field is "lähetys", each invoice in
' the XML file named by the first field gets its attachment folder zipped and its PDF copied into
' a per-run timestamped folder, and attachment URL elements are added to the XML. The XML is then
' copied into that folder and the whole folder is zipped. Without arguments, production defaults
' are set; either way frmPaaikkuna becomes the main form.
Option Strict On
Option Explicit On

Namespace My
    Partial Friend Class MyApplication

        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup

            Dim paiva As Date
            Dim vuosi As String
            Dim kuukausi As String
            Dim paivanro As String
            Dim pvm As String
            Dim tunti As String
            Dim minuutit As String
            Dim sekunnit As String

            Dim komentorivi As String
            Dim apix As String

            Dim ytunnus As String
            Dim laskunnro As String
            Dim rivit() As String
            Dim i As Integer
            Dim j As Integer

            Dim polku As String
            Dim liitehakemisto As String

            Dim zipinnimi As String

            Dim pdfpolku As String
            Dim zipnimi As String

            Dim rivilisays As String

            komentorivi = ""

            gkomentorivi = ""

            ' komentorivi is set to empty just above, so only whether command-line arguments exist
            ' decides this branch.
            If komentorivi <> "" Or e.CommandLine.Count > 0 Then

                gKaynnistettyMuustaTaldaniaOhjelmasta = True

                If komentorivi = "" Then
                    ' The upper bound is Count - 1, so two arguments give indices 0 and 1.
                    ReDim gKomentoriviParametrit(e.CommandLine.Count - 1)
                    For i = 0 To e.CommandLine.Count - 1
                        gKomentoriviParametrit(i) = e.CommandLine(i)
                    Next i
                Else
                End If

                ' Each part is zero-padded (year to 4 digits, the rest to 2), so pvm is always 14
                ' digits; it names this run's folders, which differ only when runs fall in
                ' different seconds.
                paiva = Date.UtcNow ' ei .Now
                vuosi = Format(Year(paiva), "0000")
                kuukausi = Format(Month(paiva), "00")
                paivanro = Format(Day(paiva), "00")
                tunti = Format(Hour(paiva), "00")
                minuutit = Format(Minute(paiva), "00")
                sekunnit = Format(Second(paiva), "00")

                pvm = vuosi & kuukausi & paivanro & tunti & minuutit & sekunnit

                ' Laitetaan komentoriveistä parametrit: hakemistonnimi -lahetys;verkkolaskuu;WV 
                If komentorivi <> "" Then
                    versio.gParams = komentorivi.Split(";"c)
                    gkomentorivi = komentorivi
                Else
                    ' Only the first argument is used, with fields by position: 0 file path, 1
                    ' action, 3 folder choice, 4 environment; fewer than five fields throws when
                    ' index 3 or 4 is read.
                    versio.gParams = gKomentoriviParametrit(0).Split(";"c)
                    gkomentorivi = gKomentoriviParametrit(0)
                End If

                If versio.gParams(3) = "WV" Then
                    apix = "isannointi"
                Else
                    apix = "laskutus"
                End If

                gYmparisto = versio.gParams(4)
                If gYmparisto = "testi" Then
                    gTesti = True
                Else
                    gTesti = False
                End If

                If versio.gParams(1) = "lähetys" Then

                    polku = versio.gParams(0)
                    ytunnus = ""
                    laskunnro = "" ' Tunnus, jonka alle viedää laita
                    ' The file is read and later written back in code page 1252, so its characters
                    ' keep the same encoding.
                    rivit = IO.File.ReadAllLines(polku, System.Text.Encoding.GetEncoding(1252))
                    j = 0
                    Do While j <= UBound(rivit)
                        ' A line may supply the tax code, the invoice number or both; an invoice
                        ' is handled only after both have been seen.
                        If rivit(j).Contains("SellerOrganisationTaxCode") Then
                            ytunnus = fe_taginArvo(rivit(j), "SellerOrganisationTaxCode")
                            gYtunnus = ytunnus
                            gYtunnus = fe_pelkinNumeroin(gYtunnus)
                            ' Only digits are kept, then a hyphen goes before the last one, e.g.
                            ' 12345678 becomes 1234567-8; a value with no digits makes Substring
                            ' throw.
                            gYtunnus = gYtunnus.Substring(0, gYtunnus.Length - 1) & "-" & gYtunnus.Substring(gYtunnus.Length - 1, 1)
                            ytunnus = gYtunnus
                        End If
                        If rivit(j).Contains("InvoiceNumber") Then
                            laskunnro = fe_taginArvo(rivit(j), "InvoiceNumber")
                        End If
                        If ytunnus <> "" And laskunnro <> "" Then
                            liitehakemisto = AinHakesto() & apix & "\" & ytunnus & "\liitteet\" & laskunnro
                            ' zipnimi names a folder, not a zip file: one per seller and run.
                            zipnimi = AinHakesto() & gYmparisto & "\lahetetyt\" & ytunnus & "\" & pvm
                            If Not IO.Directory.Exists(zipnimi) Then
                                IO.Directory.CreateDirectory(zipnimi)
                            End If
                            If IO.Directory.Exists(liitehakemisto) Then
                                zipinnimi = zipnimi & "\liite" & laskunnro & ".zip"
                                ' CreateFromDirectory throws if this zip already exists.
                                System.IO.Compression.ZipFile.CreateFromDirectory(liitehakemisto, zipinnimi)
                            End If

                            pdfpolku = AinHakesto() & apix & "\" & ytunnus & "\" & laskunnro & "\" & laskunnro & ".pdf"

                            If IO.File.Exists(pdfpolku) Then
                                ' Copy does not overwrite, so an existing PDF of the same name
                                ' throws.
                                IO.File.Copy(pdfpolku, zipnimi & "\" & laskunnro & ".pdf")
                            End If

                            ' Moves j to the line closing the current invoice.
                            Do While j <= UBound(rivit) AndAlso Not rivit(j).Contains("</Finvoice>")
                                j = j + 1
                            Loop
                            rivilisays = ""
                            ' The two elements are inserted into one array line with embedded line
                            ' breaks; writing and re-reading splits them into real lines, so j + 2
                            ' lands back on the closing tag and the j + 1 below steps past it.
                            If IO.Directory.Exists(liitehakemisto) AndAlso j <= UBound(rivit) AndAlso rivit(j).Contains("</Finvoice>") Then
                                rivilisays = "<InvoiceUrlNameText>APIX_ATTACHMENT</InvoiceUrlNameText>" & vbNewLine
                                rivilisays = rivilisays & "<InvoiceUrlText>file://liite" & laskunnro & ".zip</InvoiceUrlText>" & vbNewLine
                                rivit(j) = rivit(j).Replace("</Finvoice>", rivilisays & "</Finvoice>")
                                IO.File.WriteAllLines(polku, rivit, System.Text.Encoding.GetEncoding(1252))
                                rivit = IO.File.ReadAllLines(polku, System.Text.Encoding.GetEncoding(1252))
                                j = j + 2
                            End If
                            ' Cleared so the next invoice needs both values found again.
                            ytunnus = ""
                            laskunnro = ""
                        End If
                        j = j + 1
                    Loop

                    ' The folder used is the one built for the last handled invoice.
                    IO.File.Copy(polku, zipnimi & "\laskut.xml")

                    ' The full zip lives in a separate tree keyed by the last seller's gYtunnus
                    ' and the run's pvm.
                    gKokoLaskunZippi = AinHakesto() & gYmparisto & "\lahetetyt_zipit" & "\" & gYtunnus & "\" & pvm & "\laskut.zip"

                    ' CreateFromDirectory needs its target's folder to exist, so it is created
                    ' here if missing.
                    If Not IO.Directory.Exists(fe_PaljasHakemisto(gKokoLaskunZippi)) Then
                        IO.Directory.CreateDirectory(fe_PaljasHakemisto(gKokoLaskunZippi))
                    End If

                    System.IO.Compression.ZipFile.CreateFromDirectory(zipnimi, gKokoLaskunZippi)

                End If
            Else

                ' Without arguments, nothing sets the environment, so production is assumed.
                gKaynnistettyMuustaTaldaniaOhjelmasta = False
                gYmparisto = "tuotanto" ' Asetetaan tuotanto tässä, kun ei vielä ole ketään kyselemässä
                gTesti = False

            End If

            If True Then

                ' Both branches assign the same new frmPaaikkuna.
                If gKaynnistettyMuustaTaldaniaOhjelmasta = True Then
                    My.Application.MainForm = New frmPaaikkuna
                Else
                    My.Application.MainForm = New frmPaaikkuna
                End If

            End If


        End Sub

    End Class
End Namespace
