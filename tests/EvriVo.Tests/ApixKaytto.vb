' Runs the Apix stand-in of stubs/apix on a free loopback port for one test, with the program's
' Apix settings pointed at it.
Public MustInherit Class ApixKaytto
    Inherits Kaytto

    Protected ReadOnly Osoite As String
    Private ReadOnly apix As Object

    Protected Sub New()
        Dim vapaa As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        vapaa.Start()
        Osoite = "http://127.0.0.1:" & CType(vapaa.LocalEndpoint, Net.IPEndPoint).Port
        vapaa.Stop()
        Dim tilit = Tee(Path.GetTempFileName(), String.Join(vbLf,
            "9900011-1;Myyjä Oy;myyja@esimerkki.example;salasana1;50",
            "9900012-2;Ostaja Oy;ostaja@esimerkki.example;salasana2;laskutus",
            "9900013-3;Kolmas Oy;kolmas+apix@esimerkki.example;salasana3;50"))
        apix = Kaynnista(New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ApixStub.exe") & """ " & Osoite.Split(":"c)(2) & " """ & tilit & """") With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        apix.StandardOutput.ReadLine()
        For Each asetus In {"ApixApi", "ApixTestiApi", "ApixTerminal", "ApixTestiTerminal"}
            EvriVo.My.MySettings.Default(asetus) = Osoite
        Next
        Poista(Hakemisto & "~response_xferid2.txt", Hakemisto & "~response.txt", Hakemisto & "tuotanto/lahetetyt/~sendinvoicezip.txt")
    End Sub

    Public Overrides Sub Dispose()
        apix.Kill()
        MyBase.Dispose()
    End Sub

    ' Adding a company as a user does it: the dialog filled in and OK; waits for the company in the list
    ' unless told not to.
    Protected Sub Lisaa(ikkuna As frmPaaikkuna, ytunnus As String, nimi As String, kayttaja As String, salasana As String, Optional listaan As Boolean = True)
        ' In test mode the company's files carry the "testi-" prefix.
        Dim etuliite = If(ikkuna.optTesti.Checked, "testi-", "")
        Poista(Hakemisto & etuliite & ytunnus & ".idt", Hakemisto & etuliite & ytunnus & ".nim")
        ' The handler is registered before the click below so that it is in place when the dialog
        ' appears.
        KunAukeaa(Function(f) TypeOf f Is frmKayttajatunnusJaSalasana,
                  Sub(f)
                      Dim d = CType(f, frmKayttajatunnusJaSalasana)
                      d.txtYtunnus.Text = ytunnus
                      d.txtYrityksenNimi.Text = nimi
                      d.txtKayttajatunnus.Text = kayttaja
                      d.txtSalasana.Text = salasana
                      Paina(d, "OK")
                  End Sub)
        ikkuna.cmdNoudaTransferID.PerformClick()
        ' List entries have the form "Y-tunnus / name", for example "9900011-1 / Myyjä Oy".
        If listaan Then Assert.True(Odota(Function() ikkuna.lstYtunnus.Items.Contains(ytunnus & " / " & nimi)))
    End Sub

    Protected Shared Sub Valitse(ikkuna As frmPaaikkuna, ytunnus As String)
        ' FindString matches by prefix, and the " /" keeps one Y-tunnus from matching a longer
        ' one. If nothing matches, it returns -1, which leaves nothing selected.
        ikkuna.lstYtunnus.SelectedIndex = ikkuna.lstYtunnus.FindString(ytunnus & " /")
    End Sub

    ' Starts the built EvriVo.exe as another program starts it, with its config pointed at the
    ' stand-in; True if it ended by itself.
    Protected Function Kaynnistetty(argumentti As String) As Boolean
        Dim kansio = Path.Combine(Path.GetTempPath(), "evrivo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(kansio)
        Poista(kansio)
        ' The "EvriVo.exe" prefix also picks up EvriVo.exe.config, which is edited below. Copying
        ' to a fresh folder leaves the test's own config untouched.
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory).Where(Function(x) Path.GetFileName(x).StartsWith("EvriVo.exe") Or Path.GetFileName(x).StartsWith("System."))
            File.Copy(f, Path.Combine(kansio, Path.GetFileName(f)))
        Next
        Dim asetukset = Path.Combine(kansio, "EvriVo.exe.config")
        File.WriteAllText(asetukset, Text.RegularExpressions.Regex.Replace(File.ReadAllText(asetukset), "https://[a-z.-]+\.apix\.fi", Osoite))
        Dim ohjelma = Kaynnista(New ProcessStartInfo("mono", """" & Path.Combine(kansio, "EvriVo.exe") & """ """ & argumentti & """") With {.UseShellExecute = False})
        ' False after 60 seconds if the program is still running; the wait does not stop it.
        Return ohjelma.WaitForExit(60000)
    End Function

    ' A zip to send, holding the Finvoice file.
    Protected Function Paketti(laskut As String) As String
        Dim kansio = Path.Combine(Path.GetTempPath(), "evrivo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(kansio)
        File.WriteAllText(Path.Combine(kansio, "laskut.xml"), laskut, Text.Encoding.GetEncoding(1252))
        Compression.ZipFile.CreateFromDirectory(kansio, kansio & ".zip")
        Poista(kansio, kansio & ".zip")
        Return kansio & ".zip"
    End Function

    ' A Finvoice file of one invoice a number, from the seller to the buyer (tax codes FI…).
    Protected Shared Function Finvoice(myyja As String, ostaja As String, ParamArray numerot() As String) As String
        Return "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf & String.Concat(numerot.Select(Function(n) String.Join(vbCrLf,
            "<Finvoice Version=""3.0"">", "<SellerPartyDetails>",
            "<SellerOrganisationTaxCode>FI" & myyja.Replace("-", "") & "</SellerOrganisationTaxCode>",
            "<SellerOrganisationName>Myyjä Oy</SellerOrganisationName>", "</SellerPartyDetails>", "<BuyerPartyDetails>",
            "<BuyerOrganisationTaxCode>FI" & ostaja.Replace("-", "") & "</BuyerOrganisationTaxCode>", "</BuyerPartyDetails>",
            "<InvoiceDetails>", "<InvoiceNumber>" & n & "</InvoiceNumber>",
            "<InvoiceTotalVatIncludedAmount AmountCurrencyIdentifier=""EUR"">124.00</InvoiceTotalVatIncludedAmount>",
            "<InvoiceDueDate Format=""CCYYMMDD"">20270115</InvoiceDueDate>", "</InvoiceDetails>", "</Finvoice>", "")))
    End Function
End Class
