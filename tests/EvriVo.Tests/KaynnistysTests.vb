' EvriVo started by another program to send a batch, and the rules of that start.
Public Class KaynnistysTests
    Inherits ApixKaytto

    ''' <summary>
    ''' The seller's sent folder in the test environment; each send makes one subfolder there.
    ''' </summary>
    Private ReadOnly lahetetyt As String = Hakemisto & "testi/lahetetyt/9900011-1/"

    Public Sub New()
        ' The folders a send writes to are removed after each test, so each test sees exactly one
        ' send.
        Poista(lahetetyt, Hakemisto & "testi/lahetetyt_zipit/9900011-1", Hakemisto & "isannointi/9900011-1", Hakemisto & "laskutus/9900011-1")
        Ikkunassa(
            Sub(ikkuna)
                ' Each test starts with the seller registered in the test environment.
                ikkuna.optTesti.PerformClick()
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
            End Sub)
    End Sub

    ' Sends a Finvoice file of invoices 9201 and 9202, the first with attachments and a PDF
    ' under the folder given; returns the sent laskut.xml and the reply.
    Private Function Laheta(liitekansio As String, valinta As String) As String()
        ' A folder that did not exist before is removed after the test; an existing one is kept.
        If Not Directory.Exists(Hakemisto & liitekansio) Then Poista(Hakemisto & liitekansio)
        Directory.CreateDirectory(Hakemisto & liitekansio & "/9900011-1/liitteet/9201")
        File.WriteAllText(Hakemisto & liitekansio & "/9900011-1/liitteet/9201/liite.txt", "liite")
        Directory.CreateDirectory(Hakemisto & liitekansio & "/9900011-1/9201")
        File.WriteAllText(Hakemisto & liitekansio & "/9900011-1/9201/9201.pdf", "pdf")
        ' The Finvoice file lives in a temporary file that is removed after the test.
        Dim laskut = Tee(Path.GetTempFileName(), Finvoice("9900011-1", "9900012-2", "9201", "9202"))
        Dim vastaus = Path.GetTempFileName()
        ' Only scheduled for removal after the test; the program writes its reply to this path.
        Poista(vastaus)
        ' The start line is semicolon-separated: Finvoice file, the word lähetys, reply file,
        ' choice and environment.
        Assert.True(Kaynnistetty(laskut & ";lähetys;" & vastaus & ";" & valinta & ";testi"))
        ' Single fails the test unless exactly one send folder with one laskut.xml exists.
        Return {File.ReadAllText(Directory.GetFiles(Directory.GetDirectories(lahetetyt).Single(), "laskut.xml").Single()),
                File.ReadAllText(vastaus), laskut}
    End Function

    <Fact>
    Sub SendsTheBatchWithItsAttachmentsAndEnds()
        Dim tulos = Laheta("isannointi", "WV")
        ' The attachments of invoice 9201 are packed as liite9201.zip and linked exactly once,
        ' with one attachment marker.
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(tulos(0), "<InvoiceUrlText>file://liite9201.zip</InvoiceUrlText>").Count)
        Assert.Equal(1, Text.RegularExpressions.Regex.Matches(tulos(0), "APIX_ATTACHMENT").Count)
        Assert.Equal("Lähetetty Finvoice-tiedosto " & tulos(2) & " mahdollisine liitteineen.", tulos(1))
        Dim paketti = Directory.GetFiles(Hakemisto & "testi/lahetetyt_zipit/9900011-1", "laskut.zip", SearchOption.AllDirectories).Single()
        Using zip = Compression.ZipFile.OpenRead(paketti)
            ' The sent package holds the PDF, the invoice file and the attachment zip, compared by
            ' name in sorted order.
            Assert.Equal({"9201.pdf", "laskut.xml", "liite9201.zip"}, zip.Entries.Select(Function(e) e.Name).OrderBy(Function(n) n))
        End Using
        Dim raportti = File.ReadAllText(lahetetyt & "~sendinvoicezip.txt")
        Assert.Contains("Lähetys onnistui", raportti)
        Assert.Contains("Lasku 9202 toimitettu ostajan 9900012-2 verkkolaskuosoitteeseen", raportti)
    End Sub

    ' Starts a send of one invoice of the seller given in test; returns the Finvoice file and the reply.
    Private Function Yksi(myyja As String) As String()
        Poista(Hakemisto & "testi/lahetetyt/" & myyja, Hakemisto & "testi/lahetetyt_zipit/" & myyja)
        Dim laskut = Tee(Path.GetTempFileName(), Finvoice(myyja, "9900012-2", "9301"))
        Dim vastaus = Path.GetTempFileName()
        Poista(vastaus)
        Assert.True(Kaynnistetty(laskut & ";lähetys;" & vastaus & ";WV;testi"))
        Return {laskut, File.ReadAllText(vastaus)}
    End Function

    <Fact>
    Sub UnregisteredSellerOrFailedSendIsToldInTheReply()
        ' A seller with no transfer ids gets the not-registered reply.
        Assert.Equal("Y-tunnusta 9900018-8 ei ole rekisteröity Asteriin ja/tai Apixiin testipuolelle!", Yksi("9900018-8")(1))
        ' The testi- prefix marks test-environment ids; these are rejected, so the send fails.
        Tee("testi-9900017-7.idt", "tuntematon" & vbLf & "avain" & vbLf & "tunnus")
        Dim tulos = Yksi("9900017-7")
        Assert.Equal("Finvoice-tiedoston " & tulos(0) & " lähetys epäonnistui.", tulos(1))
    End Sub

    <Fact>
    Sub OtherThanWV_TakesTheAttachmentsFromLaskutus()
        ' Any choice other than WV reads the attachments from the laskutus folder.
        Dim tulos = Laheta("laskutus", "muu")
        Assert.Contains("<InvoiceUrlText>file://liite9201.zip</InvoiceUrlText>", tulos(0))
    End Sub
End Class
