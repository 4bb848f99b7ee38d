' Stand-in for the Apix e-invoicing service's api and terminal calls that EvriVo makes:
' app-transferID, invoices, list2, download and saldo. It listens on 127.0.0.1 at the port given,
' reads the registered companies from the accounts file given (one a line:
' Y-tunnus;name;user id;password;stamp balance or "laskutus") and keeps its state in memory.
' Usage: mono ApixStub.exe PORT ACCOUNTS-FILE
Module Program

    Class Yritys
        Public Ytunnus, Nimi, Kayttaja, Salasana As String
        Public Laskutus As Boolean
        Public Saldo As Integer
        Public TransferID, KeyFromService, KeyFromApp As String
        Public ReadOnly Saapuneet As New List(Of Asiakirja)
    End Class

    Class Asiakirja
        Public DocumentID, SenderName, AmountToPay, DueDate, StorageID, StorageKey, Lasku As String
        Public Noudettu As Boolean
    End Class

    Private ReadOnly yritykset As New List(Of Yritys)
    Private ReadOnly cp1252 As Text.Encoding = Text.Encoding.GetEncoding(1252)

    Sub Main(args() As String)
        For Each rivi In File.ReadAllLines(args(1))
            Dim k = rivi.Split(";"c)
            If k.Length < 5 Then Continue For
            yritykset.Add(New Yritys With {.Ytunnus = k(0).Trim, .Nimi = k(1).Trim, .Kayttaja = k(2).Trim, .Salasana = k(3),
                          .Laskutus = k(4).Trim = "laskutus", .Saldo = If(k(4).Trim = "laskutus", 0, CInt(k(4))),
                          .TransferID = Johdettu(k, "TransferID"), .KeyFromService = Johdettu(k, "TransferKeyFromService"),
                          .KeyFromApp = Johdettu(k, "TransferKeyFromApp")})
        Next
        Dim kuuntelija As New HttpListener
        kuuntelija.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        kuuntelija.Start()
        Console.WriteLine("Apix stand-in listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim yhteys = kuuntelija.GetContext()
            Dim tavut As Byte()
            Try
                tavut = Kasittele(yhteys.Request, yhteys.Response)
            Catch ex As Exception
                tavut = Vastaus("ERR", "5000", "Virhe pyynnön käsittelyssä: " & ex.Message)
            End Try
            Console.WriteLine(yhteys.Request.HttpMethod & " " & yhteys.Request.Url.AbsolutePath)
            yhteys.Response.OutputStream.Write(tavut, 0, tavut.Length)
            yhteys.Response.Close()
        Loop
    End Sub

    Private Function Kasittele(pyynto As HttpListenerRequest, lahto As HttpListenerResponse) As Byte()
        Dim q = pyynto.QueryString
        lahto.ContentType = "text/xml; charset=utf-8"
        Select Case pyynto.Url.AbsolutePath
            Case "/app-transferID"
                Dim y = yritykset.FirstOrDefault(Function(x) x.Ytunnus = q("id"))
                If y Is Nothing Then Return Vastaus("ERR", "4040", "Invalid Customer")
                If y.Kayttaja <> q("uid") OrElse q("d") <> Tiiviste(q("id"), q("idq"), q("uid"), q("ts"), Heksana(y.Salasana)) Then
                    Return Vastaus("ERR", "4010", "Käyttäjätunnus, salasana tai tiiviste ei kelpaa")
                End If
                Return Vastaus("OK", "2000", "", Ryhma("TransferID", y.TransferID, "TransferKeyFromService", y.KeyFromService, "TransferKeyFromApp", y.KeyFromApp))

            Case "/invoices"
                Dim y = Tunnistettu(q("TraID"), q("d"), q("soft"), q("ver"), q("TraID"), q("t"))
                If y Is Nothing Then Return Vastaus("ERR", "4010", "Siirtotunnus tai tiiviste ei kelpaa")
                Dim laskut As New List(Of String)
                Using zip As New ZipArchive(pyynto.InputStream, ZipArchiveMode.Read)
                    For Each osa In zip.Entries.Where(Function(e) e.Name.EndsWith(".xml", StringComparison.OrdinalIgnoreCase))
                        Using lukija As New StreamReader(osa.Open(), cp1252)
                            laskut.AddRange(Regex.Matches(lukija.ReadToEnd(), "<Finvoice[\s>].*?</Finvoice>", RegexOptions.Singleline).Cast(Of Match).Select(Function(m) m.Value))
                        End Using
                    Next
                End Using
                If laskut.Count = 0 Then Return Vastaus("ERR", "4000", "Aineistossa ei ole Finvoice-laskuja")
                If Not y.Laskutus AndAlso laskut.Count > y.Saldo Then
                    Return Vastaus("ERR", "4020", "Verkkopostimerkkejä on " & y.Saldo & ", laskuja " & laskut.Count & ": aineistoa ei lähetetty")
                End If
                If Not y.Laskutus Then y.Saldo -= laskut.Count
                Dim tulokset As New List(Of String)
                For Each lasku In laskut
                    Dim ostaja = Ytunnukseksi(Tagi(lasku, "BuyerOrganisationTaxCode"))
                    Dim saaja = yritykset.FirstOrDefault(Function(x) x.Ytunnus = ostaja)
                    If saaja Is Nothing Then
                        tulokset.Add("Lasku " & Tagi(lasku, "InvoiceNumber") & " vastaanotettu välitettäväksi ostajalle " & ostaja)
                    Else
                        saaja.Saapuneet.Add(New Asiakirja With {.DocumentID = Tagi(lasku, "InvoiceNumber"), .SenderName = Tagi(lasku, "SellerOrganisationName"),
                            .AmountToPay = Tagi(lasku, "InvoiceTotalVatIncludedAmount"), .DueDate = Tagi(lasku, "InvoiceDueDate"),
                            .StorageID = Uusi(), .StorageKey = Uusi(), .Lasku = lasku})
                        tulokset.Add("Lasku " & Tagi(lasku, "InvoiceNumber") & " toimitettu ostajan " & ostaja & " verkkolaskuosoitteeseen")
                    End If
                Next
                Return Vastaus("OK", "2000", "", <Group><%= From t In tulokset Select <Value type="ValidateText"><%= t %></Value> %></Group>)

            Case "/list2"
                Dim y = Tunnistettu(q("TraID"), q("d"), q("TraID"), q("t"))
                If y Is Nothing Then Return Vastaus("ERR", "4010", "Siirtotunnus tai tiiviste ei kelpaa")
                Return Vastaus("OK", "2000", "", y.Saapuneet.Select(Function(a) Ryhma("StorageID", a.StorageID,
                    "StorageStatus", If(a.Noudettu, "RECEIVED", "UNRECEIVED"), "StorageKey", a.StorageKey,
                    "DocumentID", a.DocumentID, "SenderName", a.SenderName, "AmountToPay", a.AmountToPay, "DueDate", a.DueDate)).ToArray())

            Case "/download"
                Dim a = yritykset.SelectMany(Function(x) x.Saapuneet).FirstOrDefault(Function(x) x.StorageID = q("SID"))
                If a Is Nothing OrElse q("d") <> Tiiviste(q("SID"), q("t"), a.StorageKey) Then
                    Return Vastaus("ERR", "4010", "Tallennustunnus tai tiiviste ei kelpaa")
                End If
                a.Noudettu = True
                lahto.ContentType = "application/zip"
                Using muisti As New MemoryStream()
                    Using zip As New ZipArchive(muisti, ZipArchiveMode.Create)
                        Dim tavut = cp1252.GetBytes(a.Lasku)
                        Using kohde = zip.CreateEntry("invoice.xml").Open()
                            kohde.Write(tavut, 0, tavut.Length)
                        End Using
                    End Using
                    Return muisti.ToArray()
                End Using

            Case "/saldo"
                Dim y = yritykset.FirstOrDefault(Function(x) x.KeyFromApp = q("id"))
                If y Is Nothing Then Return Vastaus("ERR", "4040", "Invalid Customer")
                Return Vastaus("OK", "2000", "", Ryhma("Saldo", If(y.Laskutus, "90000", CStr(y.Saldo))))
        End Select
        lahto.StatusCode = 404
        Return Vastaus("ERR", "4040", "Tuntematon palvelu " & pyynto.Url.AbsolutePath)
    End Function

    ' The company whose transfer ID this is, if the digest over the parts and its key fits.
    Private Function Tunnistettu(traID As String, d As String, ParamArray osat() As String) As Yritys
        Dim y = yritykset.FirstOrDefault(Function(x) x.TransferID = traID)
        If y Is Nothing OrElse d <> Tiiviste(osat.Concat({y.KeyFromService}).ToArray()) Then Return Nothing
        Return y
    End Function

    Private Function Tiiviste(ParamArray osat() As String) As String
        Return "SHA-256:" & Heksana(String.Join("+", osat))
    End Function

    Private Function Heksana(teksti As String) As String
        Using sha = Security.Cryptography.SHA256.Create()
            Return String.Concat(sha.ComputeHash(Text.Encoding.UTF8.GetBytes(teksti)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ' A company's transfer ID or key, made from its account, so that its .idt still serves after
    ' the stand-in restarts.
    Private Function Johdettu(tili() As String, nimi As String) As String
        Return Heksana(tili(0) & "+" & tili(3) & "+" & nimi).Substring(0, 32)
    End Function

    Private Function Uusi() As String
        Return Guid.NewGuid().ToString("N")
    End Function

    Private Function Tagi(lasku As String, nimi As String) As String
        Return Regex.Match(lasku, "<" & nimi & "(\s[^>]*)?>(.*?)</" & nimi & ">", RegexOptions.Singleline).Groups(2).Value.Trim()
    End Function

    ' A tax code such as FI12345678 as a Y-tunnus, 1234567-8.
    Private Function Ytunnukseksi(koodi As String) As String
        Dim numerot = New String(koodi.Where(Function(c) Char.IsDigit(c)).ToArray())
        Return If(numerot.Length = 8, numerot.Substring(0, 7) & "-" & numerot.Substring(7), koodi)
    End Function

    Private Function Ryhma(ParamArray tyypitJaArvot() As String) As XElement
        Return <Group><%= From i In Enumerable.Range(0, tyypitJaArvot.Length \ 2)
                          Select <Value type=<%= tyypitJaArvot(2 * i) %>><%= tyypitJaArvot(2 * i + 1) %></Value> %></Group>
    End Function

    Private Function Vastaus(tila As String, koodi As String, teksti As String, ParamArray ryhmat() As XElement) As Byte()
        Dim xml = <Response version="1.0">
                      <Status><%= tila %></Status>
                      <StatusCode><%= koodi %></StatusCode>
                      <FreeText language="fi"><%= teksti %></FreeText>
                      <Content><%= ryhmat %></Content>
                  </Response>
        Return Text.Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & xml.ToString(SaveOptions.DisableFormatting))
    End Function
End Module
