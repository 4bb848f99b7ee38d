Imports System.IO
Imports System.Net

Partial Public Class frmPaaikkuna
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' ApixRekisterointi sends a company registration request as an XML PUT and then opens the
    ''' matching registration page in the browser. The company id comes from globalit.gYtunnus.
    ''' gTesti is not set here, so the test or production host is whichever environment the last
    ''' handler that copies optTesti selected.
    ''' </summary>
    Private Async Sub ApixRekisterointi()
        Dim tunnus As String = globalit.gYtunnus

        Dim urlRekisterointi As String
        ' Both environments put the same id into the query parameter id. Only the host part of the
        ' address differs.
        If gTesti Then
            urlRekisterointi = "https://test-api.apix.fi/registration?id=" & tunnus
        Else
            urlRekisterointi = "https://api.apix.fi/registration?id=" & tunnus
        End If

        ' The company fields are string literals assigned here. Each one is pasted into the
        ' request body as it stands.
        Dim nimi As String = "Esimerkki Oy"
        Dim toimiala As String = "Ohjelmistojen suunnittelu"
        Dim yhtiomuoto As String = "Osakeyhtiö"
        Dim sahkoposti As String = "yhteyshenkilo@esimerkki.example"
        Dim www As String = "www.esimerkki.example"
        Dim puhelin As String = "+358000000000"
        Dim yhteyshenkilo As String = "Matti Meikäläinen"
        Dim kieli As String = "fi"
        Dim katuosoite As String = "Esimerkkitie 1 A"
        Dim postitoimipaikka As String = "Helsinki"
        Dim postinumero As String = "00100"
        Dim maa As String = "FI"
        Dim kayntiKatuosoite As String = "Esimerkkitie 1 A / käynti"
        Dim kayntiPostitoimipaikka As String = "Helsinki"
        Dim kayntiPostinumero As String = "00100"
        Dim kayntiMaa As String = "FI"
        Dim laskutusKatuosoite As String = "Esimerkkitie 1 A / laskutus"
        Dim laskutusPostitoimipaikka As String = "Helsinki"
        Dim laskutusPostinumero As String = "00100"
        Dim laskutusMaa As String = "FI"

        ' The body holds four Group elements inside Request/Content. The first carries the company
        ' details, each keyed by a Value type. The other three are address groups. Each address
        ' group opens with an AddressType value (Official, Visiting or Billing) and then the same
        ' four fields, so they differ only in that first value and the variables they read.
        Dim xml As String = "<?xml version=""1.0"" encoding=""UTF-8"" standalone=""yes""?>" & vbCrLf
        xml += "<Request version=""1.0"">" & vbCrLf
        xml += "<Content>" & vbCrLf
        xml += "<Group>" & vbCrLf
        xml = xml & "<Value type=""Ytunnus"">" & tunnus & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Name"">" & nimi & "</Value>" & vbCrLf
        xml = xml & "<Value type=""FieldOfBusiness"">" & toimiala & "</Value>" & vbCrLf
        xml = xml & "<Value type=""CompanyForm"">" & yhtiomuoto & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Email"">" & sahkoposti & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Www"">" & www & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Phonenumber"">" & puhelin & "</Value>" & vbCrLf
        xml = xml & "<Value type=""ContactPerson"">" & yhteyshenkilo & "</Value>" & vbCrLf
        xml = xml & "<Value type=""LanguageCoded"">" & kieli & "</Value>" & vbCrLf
        xml += "</Group>" & vbCrLf
        xml += "<Group>" & vbCrLf
        xml += "<Value type=""AddressType"">Official</Value>" & vbCrLf
        xml = xml & "<Value type=""Street1"">" & katuosoite & "</Value>" & vbCrLf
        xml = xml & "<Value type=""PostalOffice"">" & postitoimipaikka & "</Value>" & vbCrLf
        xml = xml & "<Value type=""PostalCode"">" & postinumero & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Country"">" & maa & "</Value>" & vbCrLf
        xml += "</Group>" & vbCrLf
        xml += "<Group>" & vbCrLf
        xml += "<Value type=""AddressType"">Visiting</Value>" & vbCrLf
        xml = xml & "<Value type=""Street1"">" & kayntiKatuosoite & "</Value>" & vbCrLf
        xml = xml & "<Value type=""PostalOffice"">" & kayntiPostitoimipaikka & "</Value>" & vbCrLf
        xml = xml & "<Value type=""PostalCode"">" & kayntiPostinumero & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Country"">" & kayntiMaa & "</Value>" & vbCrLf
        xml += "</Group>" & vbCrLf
        xml += "<Group>" & vbCrLf
        xml += "<Value type=""AddressType"">Billing</Value>" & vbCrLf
        xml = xml & "<Value type=""Street1"">" & laskutusKatuosoite & "</Value>" & vbCrLf
        xml = xml & "<Value type=""PostalOffice"">" & laskutusPostitoimipaikka & "</Value>" & vbCrLf
        xml = xml & "<Value type=""PostalCode"">" & laskutusPostinumero & "</Value>" & vbCrLf
        xml = xml & "<Value type=""Country"">" & laskutusMaa & "</Value>" & vbCrLf
        xml += "</Group>" & vbCrLf
        xml += "</Content>" & vbCrLf
        xml += "</Request>"

        Dim requestRekisterointi As System.Net.HttpWebRequest = System.Net.WebRequest.Create(urlRekisterointi)

        requestRekisterointi.Method = "PUT"

        requestRekisterointi.ContentType = "text/xml"

        ' The body is encoded as UTF-8, which matches the encoding named in the XML declaration.
        ' ContentLength is the byte count, not the character count, so a letter such as ä adds two
        ' bytes rather than one.
        Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(xml)

        ' Specify the length of content to pass
        requestRekisterointi.ContentLength = buffer.Length

        ' ContentLength has to be assigned before GetRequestStream is called, because
        ' HttpWebRequest refuses changes to it once the request stream is open.
        Dim requestStream As System.IO.Stream = requestRekisterointi.GetRequestStream()

        ' Write data
        Await requestStream.WriteAsync(buffer, 0, buffer.Length)

        ' After all data is streamed, close
        requestStream.Close()

        ' These three locals carry the outcome of the Try block to the reporting code after it.
        ' Only the WebException handler sets errstatus, and it stores the failure status and the
        ' error response object at the same time.
        Dim errstatus As Boolean = False
        Dim exceptionWebstatus As System.Net.WebExceptionStatus = Net.WebExceptionStatus.Success
        Dim virheVastaus As Object = Nothing

        ' On success the response body is shown in a message box as raw text. A non-success HTTP
        ' status makes GetResponseAsync throw a WebException, which lands in the Catch below
        ' instead.
        Try
            ' Request response:
            Dim response As System.Net.WebResponse = Await requestRekisterointi.GetResponseAsync()

            ' Open data stream:
            Dim reader As New System.IO.StreamReader(response.GetResponseStream())

            Try
                Dim output As String = Await reader.ReadToEndAsync()
                MsgBox(output)
            Finally
                If reader IsNot Nothing Then
                    reader.Dispose()
                End If
            End Try
        Catch exception As System.Net.WebException
            exceptionWebstatus = exception.Status
            virheVastaus = exception.Response
            errstatus = True
        End Try
        ' Only a ProtocolError that carries an HttpWebResponse is reported: first the status code,
        ' then the error body. Other failure kinds set errstatus but show no message.
        If errstatus = True Then
            If exceptionWebstatus = System.Net.WebExceptionStatus.ProtocolError Then
                Dim httpResponse As System.Net.HttpWebResponse = TryCast(virheVastaus, System.Net.HttpWebResponse)
                If (Not IsNothing(httpResponse)) Then
                    MsgBox("HTTP: " & httpResponse.StatusCode)
                    Dim readererror As System.IO.StreamReader = New System.IO.StreamReader(httpResponse.GetResponseStream())
                    Try
                        Dim output2 As String = Await readererror.ReadToEndAsync()
                        MsgBox(output2)
                    Finally
                        If readererror IsNot Nothing Then
                            readererror.Dispose()
                        End If
                    End Try
                End If
            End If
        End If

        ' The registration page is opened after the request whatever its outcome, because this
        ' step lies outside the error checks. Process.Start is handed the address and the shell
        ' opens it.
        Dim urlSelain As String
        If gTesti Then
            urlSelain = "https://test-registration.apix.fi/?id=" & tunnus
        Else
            urlSelain = "https://registration.apix.fi/?id=" & tunnus
        End If
        Process.Start(urlSelain)
    End Sub

    ''' <summary>
    ''' ApixTestilahetys uploads a zip file from a fixed path on disk as a PUT to the invoices
    ''' endpoint. The query carries the software name, version, transfer id, a timestamp and a
    ''' SHA-256 digest. The transfer key is part of the digest input only and never appears in the
    ''' URL. gTesti is read here but not refreshed.
    ''' </summary>
    Private Async Sub ApixTestilahetys()
        Dim ohjelmaversio As String = "20171020"
        Dim siirtotunnus As String = "<TRANSFER_ID>"
        Dim siirtoavain As String = "<TRANSFER_KEY>"

        ' The timestamp is local time in the 14-digit form yyyyMMddhhmmss, with every part
        ' zero-padded, so month 3 and hour 7 become 03 and 07. The same string goes into both the
        ' digest input and the t parameter, so both must come from this one value.
        Dim nowtimeOfInquiry As DateTime = Now
        Dim _vuosi As String = Format(Year(nowtimeOfInquiry), "0000")
        Dim _kuukausi As String = Format(Month(nowtimeOfInquiry), "00")
        Dim _paivays As String = Format(Day(nowtimeOfInquiry), "00")
        Dim _tunti As String = Format(Hour(nowtimeOfInquiry), "00")
        Dim _minuutti As String = Format(Minute(nowtimeOfInquiry), "00")
        Dim _sekunti As String = Format(Second(nowtimeOfInquiry), "00")
        Dim _timeStampStringi As String = _vuosi & _kuukausi & _paivays & _tunti & _minuutti & _sekunti

        Dim salasana As String = "<SALASANA>"
        Dim dSHA256 As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
        Dim bytes As Byte() = globalit.Byteiksi(salasana)
        Dim hash As Byte() = dSHA256.ComputeHash(bytes)
        Dim salasananTiiviste As String = globalit.Tekstiksi(hash)

        Dim tunnus As String = "1234567-8"
        Dim idq As String = "y-tunnus"
        Dim appID As String = "kayttaja@esimerkki.example"

        ' The digest input is the software name, version, transfer id, timestamp and transfer key,
        ' joined by '+' in that order. The hex form of its SHA-256 follows "SHA-256:" in the d
        ' parameter. Changing the order or the separator changes the digest.
        Dim teksti As String = "Taldania+" + ohjelmaversio + "+" + siirtotunnus + "+" + _timeStampStringi + "+" + siirtoavain
        bytes = globalit.Byteiksi(teksti)
        hash = dSHA256.ComputeHash(bytes)
        Dim hashoitu_teksti As String = globalit.Bytes_To_Hex(hash)

        Dim urlSendInvoice As String
        If gTesti Then
            urlSendInvoice = "https://test-api.apix.fi/invoices?soft=Taldania&ver=" & ohjelmaversio & "&TraID=" & siirtotunnus & "&t=" & _timeStampStringi & "&d=SHA-256:" & hashoitu_teksti
        Else
            urlSendInvoice = "https://api.apix.fi/invoices?soft=Taldania&ver=" & ohjelmaversio & "&TraID=" & siirtotunnus & "&t=" & _timeStampStringi & "&d=SHA-256:" & hashoitu_teksti
        End If

        Dim requestSendInvoice As System.Net.HttpWebRequest = System.Net.WebRequest.Create(urlSendInvoice)

        requestSendInvoice.Method = "PUT"

        requestSendInvoice.ContentType = "application/octet-stream"

        ' Open request stream
        Dim buffer() As Byte
        ' The whole file is read into memory first, so its length is known for ContentLength
        ' before the request stream opens. A missing file throws here, before any network traffic.
        buffer = System.IO.File.ReadAllBytes("c:\finvoice\finvoice_taldania.zip")

        ' Specify the length of content to pass
        requestSendInvoice.ContentLength = buffer.Length

        Dim requestStream As System.IO.Stream = requestSendInvoice.GetRequestStream()

        ' Write data
        Await requestStream.WriteAsync(buffer, 0, buffer.Length)

        ' After all data is streamed, close
        requestStream.Close()

        ' Same outcome handling as the registration request: a success body is shown as text, and
        ' only an HTTP protocol error with a response gets a status and body message.
        Dim errstatus As Boolean = False
        Dim exceptionWebstatus As System.Net.WebExceptionStatus = Net.WebExceptionStatus.Success
        Dim virheVastaus As Object = Nothing

        Try
            ' Request response:
            Dim response As System.Net.WebResponse = Await requestSendInvoice.GetResponseAsync()

            ' Open data stream:
            Dim reader As New System.IO.StreamReader(response.GetResponseStream())

            Try
                Dim output As String = Await reader.ReadToEndAsync()
                MsgBox(output)
            Finally
                If reader IsNot Nothing Then
                    reader.Dispose()
                End If
            End Try
        Catch exception As System.Net.WebException
            exceptionWebstatus = exception.Status
            virheVastaus = exception.Response
            errstatus = True
        End Try
        If errstatus = True Then
            If exceptionWebstatus = System.Net.WebExceptionStatus.ProtocolError Then
                Dim httpResponse As System.Net.HttpWebResponse = TryCast(virheVastaus, System.Net.HttpWebResponse)
                If (Not IsNothing(httpResponse)) Then
                    MsgBox("HTTP: " & httpResponse.StatusCode)
                    Dim readererror As System.IO.StreamReader = New System.IO.StreamReader(httpResponse.GetResponseStream())
                    Try
                        Dim output2 As String = Await readererror.ReadToEndAsync()
                        MsgBox(output2)
                    Finally
                        If readererror IsNot Nothing Then
                            readererror.Dispose()
                        End If
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' cmdApixSaldo_Click queries the balance for the company selected in lstYtunnus and shows it.
    ''' The id is the part of the list text before the first '/', mapped through LueUniqueCompanyId.
    ''' This handler refreshes the shared flag gTesti from optTesti, which also affects later
    ''' methods that read the flag without setting it.
    ''' </summary>
    Private Async Sub cmdApixSaldo_Click(sender As Object, e As EventArgs) Handles cmdKatsoPostimerkkisaldo.Click
        ' An empty or blank selection stops here, before any network call.
        If lstYtunnus.Text.Trim = "" Then
            MsgBox("Valitse tai syötä Y-tunnus")
            Exit Sub
        End If

        If optTesti.Checked Then
            gTesti = True
        Else
            gTesti = False
        End If

        Dim y As String = lstYtunnus.Text
        ' Example: "1234567-8 / ABC" splits into "1234567-8 " and " ABC", and trimming the first
        ' piece gives "1234567-8". A text with no '/' yields the whole text.
        Dim tunnus As String = y.Split("/")(0).Trim

        tunnus = LueUniqueCompanyId(tunnus)

        Dim urlSaldo As String
        If gTesti Then
            urlSaldo = My.Settings.ApixTestiApi & "/saldo" & "?id=" & tunnus
        Else
            urlSaldo = My.Settings.ApixApi & "/saldo" & "?id=" & tunnus
        End If

        Dim client As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
        Dim request As System.Net.Http.HttpRequestMessage = New System.Net.Http.HttpRequestMessage()
        request.RequestUri = New Uri(urlSaldo)
        request.Method = System.Net.Http.HttpMethod.Get

        ' SendAsync does not throw for an error HTTP status, so an error response body is read and
        ' inspected the same way as a successful one.
        Dim response = Await client.SendAsync(request)
        Dim responseBodyAsText = Await response.Content.ReadAsStringAsync()

        ' A body of 50 characters or fewer is ignored without any message. Otherwise a line break
        ' is inserted between every pair of adjacent tags ("><"), and the text is saved to
        ' ~response.txt under AinHakesto and loaded back from that file. The file is overwritten
        ' on every call.
        If Not IsNothing(responseBodyAsText) And responseBodyAsText.Length > 50 Then
            responseBodyAsText = responseBodyAsText.Replace("><", ">" & vbCrLf & "<")
            File.WriteAllText(globalit.AinHakesto & "~response.txt", responseBodyAsText)

            Dim vastausDoc = XDocument.Load(globalit.AinHakesto & "~response.txt")
            ' The balance is taken from the first Value element under Content/Group. The predicate
            ' tests Value, which is a string, so in practice the first such element is used. When
            ' no Content group exists, the error branch reads StatusCode and FreeText instead.
            Dim saldo As XElement = vastausDoc.Descendants("Content").
                Descendants("Group").
                Descendants("Value").
                FirstOrDefault(Function(x) Not IsNothing(x.Value))
            If Not IsNothing(saldo) Then
                ' The value "90000" gets its own message and leaves cmdApixVerkkokauppa as it was.
                ' Any other value is shown through fe_yleisVal and enables that button.
                If saldo.Value = "90000" Then
                    MsgBox("Olet Apixin laskutusasiakas, joten" & vbCrLf & "et tarvitse verkkopostimerkkejä" & vbCrLf & "etkä niiden saldoa.")
                Else
                    MsgBox("Saldo = " & fe_yleisVal(saldo.Value))
                    cmdApixVerkkokauppa.Enabled = True
                End If
            Else
                ' The ... axis takes the text of the first matching descendant. If the element is
                ' absent, Value is Nothing and that part of the message stays empty.
                Dim _statuscode As String = vastausDoc...<Response>...<StatusCode>.Value
                Dim _freetext As String = vastausDoc...<Response>...<FreeText>.Value
                Dim _kommentti As String = ""
                Dim _testi As String
                If gTesti Then
                    _testi = "testi"
                Else
                    _testi = "tuotanto"
                End If
                ' The extra explanation is added only for the exact FreeText "Invalid Customer".
                ' It names the environment chosen by gTesti, "testi" or "tuotanto".
                If _freetext = "Invalid Customer" Then
                    _kommentti = vbCrLf + "Asiakasta " + lstYtunnus.Text + vbCrLf + "ei löydy Apixin palvelun " + _testi + "ympäristöstä."
                End If
                MsgBox("Virhe " & _statuscode & vbCrLf & _freetext & _kommentti)
            End If
        End If

    End Sub

    ''' <summary>
    ''' cmdApixLasketut_Click extracts the company id the same way as the balance query. It builds
    ''' the address from fixed hosts rather than My.Settings. It does not parse the reply; it writes
    ''' it to ~response_used.txt and lets the shell open that file.
    ''' </summary>
    Private Async Sub cmdApixLasketut_Click(sender As Object, e As EventArgs)
        If lstYtunnus.Text.Trim = "" Then
            MsgBox("Valitse tai syötä Y-tunnus")
            Exit Sub
        End If

        If optTesti.Checked Then
            gTesti = True
        Else
            gTesti = False
        End If

        Dim y As String = lstYtunnus.Text
        Dim tunnus As String = y.Split("/")(0).Trim

        tunnus = LueUniqueCompanyId(tunnus)

        Dim urlSaldo As String
        If gTesti Then
            urlSaldo = "https://test-api.apix.fi/GetUsedSaldo" & "?id=" & tunnus
        Else
            urlSaldo = "https://api.apix.fi/GetUsedSaldo" & "?id=" & tunnus
        End If

        Dim client As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
        Dim request As System.Net.Http.HttpRequestMessage = New System.Net.Http.HttpRequestMessage()
        request.RequestUri = New Uri(urlSaldo)
        request.Method = System.Net.Http.HttpMethod.Get

        Dim response = Await client.SendAsync(request)
        Dim responseBodyAsText = Await response.Content.ReadAsStringAsync()

        ' The threshold here is 5 characters. A shorter body produces the message that no balance
        ' has been used.
        If Not IsNothing(responseBodyAsText) And responseBodyAsText.Length > 5 Then
            responseBodyAsText = responseBodyAsText.Replace("><", ">" & vbCrLf & "<")
            File.WriteAllText(globalit.AinHakesto & "~response_used.txt", responseBodyAsText)
            Process.Start(globalit.AinHakesto & "~response_used.txt")
        Else
            MsgBox("Saldoa ei ole käytetty")
        End If
    End Sub

    ''' <summary>
    ''' cmdApixLuoSiirtotunnukset_Click collects the company id, name, user id and password through
    ''' a dialog and requests transfer credentials from the app-transferID endpoint. It stores the
    ''' three returned values, one per line, in a per-company .idt file.
    ''' </summary>
    Private Async Sub cmdApixLuoSiirtotunnukset_Click(sender As Object, e As EventArgs) Handles cmdNoudaTransferID.Click
        ' ****************************************************************************************
        ' Hae tunnistautumisen siirtotunnukset serveriltä ja kirjoita ne tiedostoon
        ' ****************************************************************************************

        frmKayttajatunnusJaSalasana.ShowDialog()
        ' The dialog's result arrives through the shared gPeruuta flag. When it is set, nothing is
        ' written and nothing is sent.
        If gPeruuta Then
            Exit Sub
        End If

        If optTesti.Checked Then
            gTesti = True
        Else
            gTesti = False
        End If

        Dim tunnus As String = frmKayttajatunnusJaSalasana.txtYtunnus.Text

        ' The test environment adds a "testi-" prefix, so "1234567-8" maps to testi-1234567-8.idt
        ' in test and 1234567-8.idt in production. Both environments therefore keep separate files
        ' side by side. The .nim file follows the same naming rule.
        Dim idtTiedosto As String
        If gTesti Then
            idtTiedosto = AinHakesto() & "testi-" & tunnus & ".idt"
        Else
            idtTiedosto = AinHakesto() & tunnus & ".idt"
        End If
        ' An existing .idt file triggers a question. No leaves everything unchanged; Yes continues
        ' and may overwrite the file.
        If File.Exists(idtTiedosto) Then
            If MsgBox("Y-tunnus " & tunnus & " on jo Asterissa. Noudetaanko silti siirtotunnukset?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Exit Sub
            End If
        End If

        ' NIMI talteen
        Dim yrityksenNimi As String = frmKayttajatunnusJaSalasana.txtYrityksenNimi.Text
        Dim nimi As String
        If gTesti Then
            nimi = AinHakesto() & "testi-" & tunnus & ".nim"
        Else
            nimi = AinHakesto() & tunnus & ".nim"
        End If
        ' The company name is stored at this point, before the request is sent, so the .nim file
        ' exists whatever the request's outcome.
        File.WriteAllText(nimi, yrityksenNimi)
        ' -----------------------------------------------------

        Dim idq As String = "y-tunnus"
        Dim appID As String = frmKayttajatunnusJaSalasana.txtKayttajatunnus.Text
        Dim salasana As String = frmKayttajatunnusJaSalasana.txtSalasana.Text
        ' All the dialog's text boxes are read before Close, because the values are still needed
        ' below and the form is the shared default instance.
        frmKayttajatunnusJaSalasana.Close()

        Dim teksti As String

        teksti = ""
        teksti = teksti & "Salasana" & vbCrLf & salasana & vbCrLf & vbCrLf

        ' The password is hashed with SHA-256 and converted to hex. Only this hash enters the
        ' digest input below.
        Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(salasana)
        Dim sha256 As New System.Security.Cryptography.SHA256Managed()
        Dim hash() As Byte = sha256.ComputeHash(b)
        Dim hashedPassword As String = globalit.Bytes_To_Hex(hash)
        teksti = teksti & "Salasanan tiiviste" & vbCrLf & hashedPassword & vbCrLf & vbCrLf

        ' Unlike the other handlers, this timestamp is taken from UTC rather than local time. It
        ' uses the same 14-digit yyyyMMddhhmmss layout, and the digest and the ts parameter share
        ' the string.
        Dim nowtimeOfInquiry As DateTime = Date.UtcNow
        Dim _vuosi As String = Format(Year(nowtimeOfInquiry), "0000")
        Dim _kuukausi As String = Format(Month(nowtimeOfInquiry), "00")
        Dim _paivays As String = Format(Day(nowtimeOfInquiry), "00")
        Dim _tunti As String = Format(Hour(nowtimeOfInquiry), "00")
        Dim _minuutti As String = Format(Minute(nowtimeOfInquiry), "00")
        Dim _sekunti As String = Format(Second(nowtimeOfInquiry), "00")
        Dim _timeStampStringi As String = _vuosi & _kuukausi & _paivays & _tunti & _minuutti & _sekunti

        ' The digest input is company id, id type, user id, timestamp and password hash joined by
        ' '+', for example 1234567-8+y-tunnus+<user>+<ts>+<hash>. Its SHA-256 in hex becomes the d
        ' parameter.
        Dim _uusteksti As String = "" + tunnus + "+" + idq + "+" + appID + "+" + _timeStampStringi + "+" + hashedPassword
        teksti = teksti & "Tiivisteen lähtötieto" & vbCrLf & _uusteksti & vbCrLf & vbCrLf

        Dim b2() As Byte = System.Text.Encoding.UTF8.GetBytes(_uusteksti)
        Dim sha256_2 As New System.Security.Cryptography.SHA256Managed()
        Dim hash2() As Byte = sha256_2.ComputeHash(b2)
        Dim digestString As String = globalit.Bytes_To_Hex(hash2)

        teksti = teksti & "Tiiviste" & vbCrLf & digestString & vbCrLf & vbCrLf

        ' ************************************************************
        ' GET (Hanki siirtotunnukset)
        ' ************************************************************

        Dim urlTransferID As String
        If gTesti Then
            ' Only the user id goes through Uri.EscapeDataString. The other values are placed into
            ' the query unchanged.
            urlTransferID = My.Settings.ApixTestiApi & "/app-transferID" _
                        & "?id=" & tunnus _
                        & "&idq=" & idq _
                        & "&uid=" & Uri.EscapeDataString(appID) _
                        & "&ts=" & _timeStampStringi _
                        & "&d=SHA-256:" & digestString
        Else
            urlTransferID = My.Settings.ApixApi & "/app-transferID" _
                        & "?id=" & tunnus _
                        & "&idq=" & idq _
                        & "&uid=" & Uri.EscapeDataString(appID) _
                        & "&ts=" & _timeStampStringi _
                        & "&d=SHA-256:" & digestString
        End If

        teksti = teksti & "GET lähetetään URIin" & vbCrLf & urlTransferID & vbCrLf & vbCrLf

        Dim client As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
        Dim request As System.Net.Http.HttpRequestMessage = New System.Net.Http.HttpRequestMessage()
        request.RequestUri = New Uri(urlTransferID)
        request.Method = System.Net.Http.HttpMethod.Get

        ' A body longer than 50 characters is line-broken, written to ~response_xferid2.txt and
        ' opened with the shell. Otherwise the numeric HTTP status and the body are shown, and the
        ' handler ends without touching the .idt file.
        Dim response = Await client.SendAsync(request)
        Dim responseBodyAsText = Await response.Content.ReadAsStringAsync()

        If Not IsNothing(responseBodyAsText) And responseBodyAsText.Length > 50 Then
            responseBodyAsText = responseBodyAsText.Replace("><", ">" & vbCrLf & "<")
            teksti = teksti & "Response" & vbCrLf & responseBodyAsText & vbCrLf & vbCrLf
            File.WriteAllText(globalit.AinHakesto & "~response_xferid2.txt", responseBodyAsText)
            Process.Start(globalit.AinHakesto & "~response_xferid2.txt")
        Else
            MsgBox("Virhe " & CInt(response.StatusCode) & vbCrLf & responseBodyAsText)
            Exit Sub
        End If

        Dim _kommentti As String = ""
        Dim _vastausDoc = XDocument.Load(globalit.AinHakesto & "~response_xferid2.txt")

        ' Each of the three lookups takes the first Value under Response/Group whose type
        ' attribute equals the wanted name. Found values are appended to _kommentti with a line
        ' break, so the order of these blocks (TransferID, TransferKeyFromService,
        ' TransferKeyFromApp) fixes the line order in the .idt file.
        Dim _appTransferID As XElement = _vastausDoc.Descendants("Response").
            Descendants("Group").
            Descendants("Value").
            FirstOrDefault(Function(x) x.Attribute("type") = "TransferID")
        If Not IsNothing(_appTransferID) Then
            _kommentti = _kommentti & _appTransferID.Value & vbCrLf
        Else
            ' A missing value shows the service's StatusCode and FreeText. If all three are
            ' missing, the same message appears three times, once per lookup.
            Dim _statuscode As String = _vastausDoc...<Response>...<StatusCode>.Value
            Dim _freetext As String = _vastausDoc...<Response>...<FreeText>.Value
            Dim _lkommentti As String = ""
            Dim _testi As String
            If gTesti Then
                _testi = "testi"
            Else
                _testi = "tuotanto"
            End If
            If _freetext = "Invalid Customer" Then
                _lkommentti = vbCrLf + "Asiakasta " + lstYtunnus.Text + vbCrLf + "ei löydy Apixin palvelun " + _testi + "ympäristöstä."
            End If
            MsgBox("Virhe " & _statuscode & vbCrLf & _freetext & _lkommentti)
        End If

        Dim _appTransferKeyFromService As XElement = _vastausDoc.Descendants("Response").
            Descendants("Group").
            Descendants("Value").
            FirstOrDefault(Function(x) x.Attribute("type") = "TransferKeyFromService")
        If Not IsNothing(_appTransferKeyFromService) Then
            _kommentti = _kommentti & _appTransferKeyFromService.Value & vbCrLf
        Else
            Dim _statuscode As String = _vastausDoc...<Response>...<StatusCode>.Value
            Dim _freetext As String = _vastausDoc...<Response>...<FreeText>.Value
            Dim _lkommentti As String = ""
            Dim _testi As String
            If gTesti Then
                _testi = "testi"
            Else
                _testi = "tuotanto"
            End If
            If _freetext = "Invalid Customer" Then
                _lkommentti = vbCrLf + "Asiakasta " + lstYtunnus.Text + vbCrLf + "ei löydy Apixin palvelun " + _testi + "ympäristöstä."
            End If
            MsgBox("Virhe " & _statuscode & vbCrLf & _freetext & _lkommentti)
        End If

        Dim _appTransferKeyFromApp As XElement = _vastausDoc.Descendants("Response").
            Descendants("Group").
            Descendants("Value").
            FirstOrDefault(Function(x) x.Attribute("type") = "TransferKeyFromApp")
        If Not IsNothing(_appTransferKeyFromApp) Then
            _kommentti = _kommentti & _appTransferKeyFromApp.Value & vbCrLf
        Else
            Dim _statuscode As String = _vastausDoc...<Response>...<StatusCode>.Value
            Dim _freetext As String = _vastausDoc...<Response>...<FreeText>.Value
            Dim _lkommentti As String = ""
            Dim _testi As String
            If gTesti Then
                _testi = "testi"
            Else
                _testi = "tuotanto"
            End If
            If _freetext = "Invalid Customer" Then
                _lkommentti = vbCrLf + "Asiakasta " + lstYtunnus.Text + vbCrLf + "ei löydy Apixin palvelun " + _testi + "ympäristöstä."
            End If
            MsgBox("Virhe " & _statuscode & vbCrLf & _freetext & _lkommentti)
        End If

        ' The file is written only when all three values were found, so a partial answer leaves
        ' any earlier .idt file as it was.
        If Not IsNothing(_appTransferID) And Not IsNothing(_appTransferKeyFromService) And Not IsNothing(_appTransferKeyFromApp) Then
            File.WriteAllText(idtTiedosto, _kommentti)
        End If
        ' TaytaLstYritykset runs on every path that reaches this point, including those where no
        ' file was written.
        TaytaLstYritykset("")

    End Sub

    ''' <summary>
    ''' cmdApixTunnistaudu_Click asks for a user id and password with InputBox and sends them with a
    ''' digest to the authuser endpoint. It shows the reply through a saved text file. The host
    ''' depends on gTesti, which this handler does not refresh from optTesti.
    ''' </summary>
    Private Async Sub cmdApixTunnistaudu_Click(sender As Object, e As EventArgs)
        If lstYtunnus.Text.Trim = "" Then
            MsgBox("Valitse tai syötä Y-tunnus")
            Exit Sub
        End If

        Dim nowtimeOfInquiry As DateTime = Now
        Dim _vuosi As String = Format(Year(nowtimeOfInquiry), "0000")
        Dim _kuukausi As String = Format(Month(nowtimeOfInquiry), "00")
        Dim _paivays As String = Format(Day(nowtimeOfInquiry), "00")
        Dim _tunti As String = Format(Hour(nowtimeOfInquiry), "00")
        Dim _minuutti As String = Format(Minute(nowtimeOfInquiry), "00")
        Dim _sekunti As String = Format(Second(nowtimeOfInquiry), "00")
        Dim _timeStampStringi As String = _vuosi & _kuukausi & _paivays & _tunti & _minuutti & _sekunti

        Dim tunnus As String
        Dim y As String = lstYtunnus.Text
        tunnus = y.Split("/")(0).Trim

        Dim salasana As String
        Dim appl As String
        Dim idq As String = "y-tunnus"

        appl = InputBox("Käyttäjätunnus")
        salasana = InputBox("Salasana")

        Dim dSHA256_1 As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()
        Dim dSHA256_2 As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()

        Dim teksti As String
        Dim bytes As Byte()
        Dim hashoitu_bytes As Byte()
        Dim hashoitu_bytes2 As Byte()
        Dim hashoitu_teksti As String

        ' The password is hashed once and converted with globalit.Tekstiksi. The second digest
        ' then covers user id, timestamp, that hash text and the plain password, joined by '+' in
        ' that order.
        Dim salasanatiivister As String
        bytes = globalit.Byteiksi(salasana)
        hashoitu_bytes = dSHA256_1.ComputeHash(bytes)
        salasanatiivister = globalit.Tekstiksi(hashoitu_bytes)

        teksti = appl + "+" + _timeStampStringi + "+" + salasanatiivister + "+" + salasana
        bytes = globalit.Byteiksi(teksti)

        hashoitu_bytes2 = dSHA256_2.ComputeHash(bytes)

        hashoitu_teksti = globalit.Tekstiksi(hashoitu_bytes2)

        Dim urlTunnistaudu As String
        If gTesti Then
            urlTunnistaudu = "https://test-api.apix.fi/authuser" & "?uid=" & Uri.EscapeDataString(appl) & "&t=" & _timeStampStringi & "&d=SHA-256:" & hashoitu_teksti & "&pass=" & Uri.EscapeDataString(salasana)
        Else
            urlTunnistaudu = "https://api.apix.fi/authuser" & "?uid=" & Uri.EscapeDataString(appl) & "&t=" & _timeStampStringi & "&d=SHA-256:" & hashoitu_teksti & "&pass=" & Uri.EscapeDataString(salasana)
        End If

        Dim client As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
        Dim request As System.Net.Http.HttpRequestMessage = New System.Net.Http.HttpRequestMessage()
        request.RequestUri = New Uri(urlTunnistaudu)
        request.Method = System.Net.Http.HttpMethod.Get

        Dim response = Await client.SendAsync(request)
        Dim responseBodyAsText = Await response.Content.ReadAsStringAsync()

        ' A body of 50 characters or fewer is dropped without a message. A longer one is
        ' line-broken, written to ~response_tunnistaudu.txt and opened.
        If Not IsNothing(responseBodyAsText) And responseBodyAsText.Length > 50 Then
            responseBodyAsText = responseBodyAsText.Replace("><", ">" & vbCrLf & "<")
            File.WriteAllText(globalit.AinHakesto & "~response_tunnistaudu.txt", responseBodyAsText)
            Process.Start(globalit.AinHakesto & "~response_tunnistaudu.txt")
        End If

    End Sub

    ''' <summary>
    ''' cmdApixLahetaTiedosto_Click uploads the zip named in txtLahetettavaZIP using the company's
    ''' stored transfer id and key, turns the service's XML reply into a readable report and opens
    ''' it. When the program was started by another program, it also writes a one-line result to the
    ''' feedback file in gParams(2) and then ends the application.
    ''' </summary>
    Private Async Sub cmdApixLahetaTiedosto_Click(sender As Object, e As EventArgs) Handles cmdLahetaInvoiceZIP.Click
        ' ********************************************************************************************
        ' Tiedoston lähetys (Verkkopostimerkki laitetaan tässä vaiheessa)
        ' ********************************************************************************************

        If lstYtunnus.Text.Trim = "" Then
            MsgBox("Valitse tai syötä Y-tunnus")
            Exit Sub
        End If

        Cursor = Cursors.WaitCursor

        Dim dSHA256 As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()

        Dim palauteAnnettu As String = ""

        Dim lahetyksenLopputulos As String

        Dim teksti As String

        Dim _uusteksti2 As String
        Dim b As Byte()
        Dim hash As Byte()

        If optTesti.Checked Then
            gTesti = True
        Else
            gTesti = False
        End If

        ' The version string goes into both the digest input and the ver parameter, so the two
        ' must always carry the same value.
        Dim versionumero As String = "1.0"
        Dim siirtotunnus As String
        Dim siirtoavain As String
        Dim y As String = lstYtunnus.Text
        Dim tunnus As String = y.Split("/")(0).Trim

        ' Transfer id and key are looked up by the bare company id taken from the list text.
        siirtotunnus = LueTransferId(tunnus)
        siirtoavain = LueTransferKey(tunnus)

        Dim nowtimeOfInquiry As DateTime = Now
        Dim _vuosi As String = Format(Year(nowtimeOfInquiry), "0000")
        Dim _kuukausi As String = Format(Month(nowtimeOfInquiry), "00")
        Dim _paivays As String = Format(Day(nowtimeOfInquiry), "00")
        Dim _tunti As String = Format(Hour(nowtimeOfInquiry), "00")
        Dim _minuutti As String = Format(Minute(nowtimeOfInquiry), "00")
        Dim _sekunti As String = Format(Second(nowtimeOfInquiry), "00")
        Dim _timeStampStringi As String = _vuosi & _kuukausi & _paivays & _tunti & _minuutti & _sekunti

        ' This is the same digest scheme as the test upload: software name, version, transfer id,
        ' local timestamp and transfer key joined by '+', hashed with SHA-256 and written as hex.
        _uusteksti2 = "Taldania+" + versionumero + "+" + siirtotunnus + "+" + _timeStampStringi + "+" + siirtoavain
        b = globalit.Byteiksi(_uusteksti2)
        hash = dSHA256.ComputeHash(b)
        Dim hashoitu_teksti As String = globalit.Bytes_To_Hex(hash)

        Dim urlSendInvoice As String
        If gTesti Then
            urlSendInvoice = My.Settings.ApixTestiApi & "/invoices?soft=Taldania&ver=" & versionumero & "&TraID=" & siirtotunnus & "&t=" & _timeStampStringi & "&d=SHA-256:" & hashoitu_teksti
        Else
            urlSendInvoice = My.Settings.ApixApi & "/invoices?soft=Taldania&ver=" & versionumero & "&TraID=" & siirtotunnus & "&t=" & _timeStampStringi & "&d=SHA-256:" & hashoitu_teksti
        End If

        Dim requestSendInvoice As System.Net.HttpWebRequest = System.Net.WebRequest.Create(urlSendInvoice)

        requestSendInvoice.Method = "PUT"

        requestSendInvoice.ContentType = "application/octet-stream"

        ' Open request stream
        Dim buffer() As Byte
        ' The path comes straight from txtLahetettavaZIP. The file is read whole so ContentLength
        ' can be set before the request stream opens.
        buffer = System.IO.File.ReadAllBytes(txtLahetettavaZIP.Text)

        ' Specify the length of content to pass
        requestSendInvoice.ContentLength = buffer.Length

        Dim requestStream As System.IO.Stream = requestSendInvoice.GetRequestStream()

        ' Write data
        Await requestStream.WriteAsync(buffer, 0, buffer.Length)

        ' After all data is streamed, close
        requestStream.Close()

        Dim errstatus As Boolean = False
        Dim exceptionWebstatus As System.Net.WebExceptionStatus = Net.WebExceptionStatus.Success
        Dim virheVastaus As Object = Nothing

        Try
            ' Request response:
            Dim response As System.Net.WebResponse = Await requestSendInvoice.GetResponseAsync()

            ' Open data stream:
            Dim reader As New System.IO.StreamReader(response.GetResponseStream())

            ' On HTTP success the reply is parsed as XML, and Response/Status decides the report
            ' text. A Status of "ERR" also sets errstatus, which later selects the failure text
            ' for the feedback file. Because no WebException occurred in that case, the HTTP error
            ' block below shows nothing.
            Try
                Dim output As String = Await reader.ReadToEndAsync()
                lahetyksenLopputulos = output

                ' The report header records the version from gVersioPvm, the environment and the
                ' file sent. The body of the report depends on the reply.
                teksti = "************************************************************" + vbCrLf
                teksti = teksti + "EvriVo, versio:" & gVersioPvm & vbCrLf
                teksti = teksti + vbCrLf
                teksti = teksti + "Finvoice-verkkolaskujen lähetys Apix Lähetä -palvelun" + vbCrLf
                If gTesti Then
                    teksti = teksti + "testiympäristöön" + vbCrLf
                Else
                    teksti = teksti + "tuotantoympäristöön" + vbCrLf
                End If
                teksti = teksti + vbCrLf
                teksti = teksti + "Lähetysraportti" + vbCrLf
                teksti = teksti + "************************************************************" + vbCrLf
                teksti = teksti + vbCrLf
                teksti = teksti + "Tiedostonimi = " & txtLahetettavaZIP.Text & vbCrLf & vbCrLf

                Dim vastaus As XDocument = XDocument.Parse(lahetyksenLopputulos)

                Dim lahetysStatus = vastaus.<Response>.<Status>.Value
                If lahetysStatus = "ERR" Then
                    errstatus = True
                    teksti = teksti + "Lähetys epäonnistui" + vbCrLf + vbCrLf
                    ' For a failed send, only FreeText elements whose language attribute is "fi"
                    ' are copied. The heading line is added once, before the first such text,
                    ' tracked by palauteAnnettu. Each FreeText is expected to carry a language
                    ' attribute.
                    Dim yy = From FreeText In vastaus.Descendants("Response").Descendants("FreeText")
                             Select FreeText
                    Dim _ika As String
                    For Each a In yy
                        _ika = ""
                        If a.Attribute("language").Value = "fi" Then
                            _ika = a.Value
                            If palauteAnnettu = "" Then
                                teksti = teksti + vbCrLf + "Apixin antama palaute:" & vbCrLf
                                palauteAnnettu = "annettu"
                            End If
                            teksti = teksti + _ika
                        End If
                    Next
                Else
                    teksti = teksti + "Lähetys onnistui" + vbCrLf

                    ' For a successful send, every Value of type ValidateText in every Content
                    ' group is appended on its own line, under the same one-time heading.
                    Dim zz = From FreeText In vastaus.Descendants("Response").Descendants("Content").Descendants("Group")
                             Select FreeText

                    For Each a In zz
                        Dim yy = From FreeText In a.Descendants("Value")
                                 Select FreeText

                        For Each z In yy
                            Dim _palaute As String = ""
                            If z.Attribute("type") = "ValidateText" Then
                                If palauteAnnettu = "" Then
                                    teksti = teksti + vbCrLf + "Apixin antama palaute:" & vbCrLf
                                    palauteAnnettu = "annettu"
                                End If
                                _palaute = z.Value
                                teksti = teksti + _palaute + vbCrLf
                            End If
                        Next
                    Next

                End If

                ' The report folder is chosen by globalit.gYtunnus, not by the id read from
                ' lstYtunnus. The folder must already exist, because File.WriteAllText does not
                ' create directories.
                Dim sFileNameFi As String = globalit.AinHakesto & globalit.gYmparisto & "\lahetetyt\" & globalit.gYtunnus & "\~sendinvoicezip.txt"
                File.WriteAllText(sFileNameFi, teksti)

                Process.Start(sFileNameFi)

            Finally
                If reader IsNot Nothing Then
                    reader.Dispose()
                End If
            End Try
        Catch exception As System.Net.WebException
            exceptionWebstatus = exception.Status
            virheVastaus = exception.Response
            errstatus = True
        End Try
        ' As in the other upload paths, only an HTTP protocol error that carries a response shows
        ' the status and body.
        If errstatus = True Then
            If exceptionWebstatus = System.Net.WebExceptionStatus.ProtocolError Then
                Dim httpResponse As System.Net.HttpWebResponse = TryCast(virheVastaus, System.Net.HttpWebResponse)
                If (Not IsNothing(httpResponse)) Then
                    MsgBox("HTTP: " & httpResponse.StatusCode)
                    Dim readererror As System.IO.StreamReader = New System.IO.StreamReader(httpResponse.GetResponseStream())
                    Try
                        Dim output2 As String = Await readererror.ReadToEndAsync()
                        MsgBox(output2)
                    Finally
                        If readererror IsNot Nothing Then
                            readererror.Dispose()
                        End If
                    End Try
                End If
            End If
        End If

        ' In this mode gParams(2) is the feedback file path and gParams(0) the name used in its
        ' message. The lblStatus texts trace each step of the folder check and the deletion of an
        ' old file. Any exception there is caught and ignored, so the write below still runs.
        If versio.gKaynnistettyMuustaTaldaniaOhjelmasta Then
            ' Lähetyksen kuittaus kutsuneen ohjelman palautetiedostoon
            lblStatus.Text = "D6.1/Onko tiedoston hakemistoa " & versio.gParams(2)
            Try
                lblStatus.Text = "D6.2/Onko hakemistoa " & Path.GetDirectoryName(versio.gParams(2)) & " // " & versio.gParams(2)
                If Directory.Exists(Path.GetDirectoryName(versio.gParams(2))) Then
                    lblStatus.Text = "D6.3/Oli hakemisto. Onko tiedostoa  " & Path.GetDirectoryName(versio.gParams(2)) & " // " & versio.gParams(2)
                    If File.Exists(versio.gParams(2)) Then
                        lblStatus.Text = "D6/On. Poistetaan tiedosto " & versio.gParams(2)
                        Kill(versio.gParams(2))
                        lblStatus.Text = "D6/Poistettu tiedosto " & versio.gParams(2)
                    End If
                End If
            Catch ex As Exception
            End Try

            ' errstatus is true after a WebException or a Status of "ERR", so both cases produce
            ' the failure text.
            If errstatus Then
                File.WriteAllText(versio.gParams(2), "Finvoice-tiedoston " & versio.gParams(0) & " lähetys epäonnistui.")
            Else
                File.WriteAllText(versio.gParams(2), "Lähetetty Finvoice-tiedosto " & versio.gParams(0) + " mahdollisine liitteineen.")
            End If

            ' The cursor is reset before End, which stops the whole application at once; no code
            ' after this block runs in this mode.
            Cursor = Cursors.Default
            End
        End If

        If versio.gKaynnistettyMuustaTaldaniaOhjelmasta = False Then
            Cursor = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' cmdApixNoutoRajattu_Click lists stored documents for the company's transfer id and filters
    ''' them by the dialog's due-date range and status choice. Each kept document is downloaded as a
    ''' zip into a per-sender folder and unpacked. Every invoice.xml is collected into one combined
    ''' file, which is then opened.
    ''' </summary>
    Private Async Sub cmdApixNoutoRajattu_Click(sender As Object, e As EventArgs) Handles cmdVastaanotaLista.Click
        If lstYtunnus.Text.Trim = "" Then
            MsgBox("Valitse tai syötä Y-tunnus")
            Exit Sub
        End If

        Dim dSHA256 As System.Security.Cryptography.SHA256 = System.Security.Cryptography.SHA256.Create()

        frmNoutorajaus.ShowDialog()
        If gPeruuta Then
            Exit Sub
        End If

        Dim minimiAika As String = ""
        Dim maksimiAika As String = ""

        '-- AIKAVÄLIRAJAUSTEN TARKISTUS JA ASETUS -------------------------------------------
        If frmNoutorajaus.chkAikarajaus.Checked Then
            ' Both limits are built as yyyyMMdd strings; for example, month 3 and day 5 add "0305"
            ' after the year. They are filled only when chkAikarajaus is checked. If the pair
            ' stays unfilled, the date test is skipped.
            minimiAika = frmNoutorajaus.dateAlkaen.Value.Year & Format(frmNoutorajaus.dateAlkaen.Value.Month, "00") & Format(frmNoutorajaus.dateAlkaen.Value.Day, "00")
            maksimiAika = frmNoutorajaus.datePaattyen.Value.Year & Format(frmNoutorajaus.datePaattyen.Value.Month, "00") & Format(frmNoutorajaus.datePaattyen.Value.Day, "00")
        End If
        '-- AIKAVÄLIRAJAUSTEN TARKISTUS JA ASETUS -------------------------------------------

        Cursor = Cursors.WaitCursor

        '-- Noudettujen kansion luonti ------------------------------------------------------
        If Not System.IO.Directory.Exists(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\") Then
            ' Folders are created in two levels: noudetut under the environment folder, then one
            ' folder per sender below it.
            System.IO.Directory.CreateDirectory(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\")
        End If

        ' Lähettäjäyrityksen alihakemiston nimen muodostus ----------------------------------
        Dim _lahettajahakemisto = lstYtunnus.Text.Split("/")
        ' The folder name swaps the two parts of the list text, so "1234567-8 / ABC" gives
        ' "ABC_1234567-8". The text must contain a '/', otherwise index 1 does not exist.
        Dim _lahettajaKansio = _lahettajahakemisto(1).Trim & "_" & _lahettajahakemisto(0).Trim
        ' Lähettäjäyrityksen alihakemiston luonti
        If Not System.IO.Directory.Exists(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\" & _lahettajaKansio & "\") Then
            System.IO.Directory.CreateDirectory(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\" & _lahettajaKansio & "\")
        End If
        '-- Noudetun lähettäjäkohtaisen kansion luonti loppuu ------------------------------

        If optTesti.Checked Then
            gTesti = True
        Else
            gTesti = False
        End If

        Dim siirtotunnus As String
        Dim siirtoavain As String
        Dim y As String = lstYtunnus.Text
        Dim tunnus As String = y.Split("/")(0).Trim
        siirtotunnus = LueTransferId(tunnus)
        siirtoavain = LueTransferKey(tunnus)

        Dim nowtimeOfInquiry As DateTime = Now
        Dim _vuosi As String = Format(Year(nowtimeOfInquiry), "0000")
        Dim _kuukausi As String = Format(Month(nowtimeOfInquiry), "00")
        Dim _paivays As String = Format(Day(nowtimeOfInquiry), "00")
        Dim _tunti As String = Format(Hour(nowtimeOfInquiry), "00")
        Dim _minuutti As String = Format(Minute(nowtimeOfInquiry), "00")
        Dim _sekunti As String = Format(Second(nowtimeOfInquiry), "00")
        Dim _timeStampStringi As String = _vuosi & _kuukausi & _paivays & _tunti & _minuutti & _sekunti

        ' The list digest input is transfer id, timestamp and transfer key joined by '+'. Unlike
        ' the upload, it has no software name or version.
        Dim st As String = siirtotunnus + "+" + _timeStampStringi + "+" + siirtoavain
        Dim bytes() As Byte = globalit.Byteiksi(st)
        Dim hash() As Byte = dSHA256.ComputeHash(bytes)

        Dim digestString As String = globalit.Bytes_To_Hex(hash)

        Dim urlNoudettuRajattu As String
        If gTesti Then
            urlNoudettuRajattu = My.Settings.ApixTestiTerminal & "/list2" _
                & "?TraID=" & siirtotunnus _
                & "&t=" & _timeStampStringi _
                & "&d=SHA-256:" & digestString
        Else
            urlNoudettuRajattu = My.Settings.ApixTerminal & "/list2" _
                & "?TraID=" & siirtotunnus _
                & "&t=" & _timeStampStringi _
                & "&d=SHA-256:" & digestString
        End If

        Dim client As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
        Dim request As System.Net.Http.HttpRequestMessage = New System.Net.Http.HttpRequestMessage()
        request.RequestUri = New Uri(urlNoudettuRajattu)
        request.Method = System.Net.Http.HttpMethod.Get

        Dim response = Await client.SendAsync(request)
        Dim responseBodyAsText = Await response.Content.ReadAsStringAsync()

        ' A body of 50 characters or fewer produces no output and no message. Otherwise each
        ' Content/Group in the list describes one stored document through typed Value elements.
        If Not IsNothing(responseBodyAsText) And responseBodyAsText.Length > 50 Then
            Dim vastaus As XDocument = XDocument.Parse(responseBodyAsText)

            Dim kaikkiRivit = From msg In vastaus.Descendants("Content").Descendants("Group")
                              Select msg

            Dim _id As String
            Dim _status As String
            Dim _avain As String
            Dim _documentId As String
            Dim _senderName As String
            Dim _amountToPay As String
            Dim _dueDate As String

            ' Noudettujen laskujen sisältö kootaan yhdeksi dokumentiksi
            Dim kokosisalto As String = ""

            ' The seven fields are cleared at the start of each group so nothing carries over from
            ' the previous document. Value types not named in the Select Case are ignored. A Value
            ' without a type attribute would throw at .Value.
            For Each kaikkiRivit_kohtaRivi In kaikkiRivit
                _id = ""
                _status = ""
                _avain = ""
                _documentId = ""
                _senderName = ""
                _amountToPay = ""
                _dueDate = ""

                Dim eriAvaimet = From kaikkiAvaimet In kaikkiRivit_kohtaRivi.Descendants("Value")
                                 Select kaikkiAvaimet

                For Each a In eriAvaimet
                    Select Case a.Attribute("type").Value
                        Case "StorageID"
                            _id = a.Value
                        Case "StorageStatus"
                            _status = a.Value
                        Case "StorageKey"
                            _avain = a.Value
                        Case "DocumentID"
                            _documentId = a.Value
                        Case "SenderName"
                            _senderName = a.Value
                        Case "AmountToPay"
                            _amountToPay = a.Value
                        Case "DueDate"
                            _dueDate = a.Value
                    End Select
                Next

                ' A group is used only when StorageID, StorageStatus and StorageKey are all
                ' present, because the download needs the id and the key.
                If _id <> "" And _status <> "" And _avain <> "" Then
                    Dim _otetanTaskuun As Boolean = True
                    ' Onko laskun eräpäivä rajatulla aikavälillä?
                    If minimiAika <> "" And maksimiAika <> "" Then
                        ' Due dates are compared as strings. This orders correctly when DueDate
                        ' uses the same eight-digit yyyyMMdd form as the limits. Both limits are
                        ' inclusive.
                        If _dueDate < minimiAika Or _dueDate > maksimiAika Then
                            _otetanTaskuun = False
                        End If
                    End If

                    ' optKaikki keeps only UNRECEIVED and RECEIVED documents, and optNoutamattomat
                    ' keeps only UNRECEIVED ones. If neither option is checked, status does not
                    ' filter.
                    If frmNoutorajaus.optKaikki.Checked And _status <> "UNRECEIVED" And _status <> "RECEIVED" Then
                        _otetanTaskuun = False
                    End If

                    ' Laskun status on vastaanottamaton?
                    If frmNoutorajaus.optNoutamattomat.Checked And _status <> "UNRECEIVED" Then
                        _otetanTaskuun = False
                    End If

                    If _otetanTaskuun Then

                        ' Each download gets a fresh timestamp and its own digest of storage id,
                        ' timestamp and storage key. Overwriting _timeStampStringi also changes
                        ' the name of the combined file written after the loop.
                        nowtimeOfInquiry = Now
                        _vuosi = Format(Year(nowtimeOfInquiry), "0000")
                        _kuukausi = Format(Month(nowtimeOfInquiry), "00")
                        _paivays = Format(Day(nowtimeOfInquiry), "00")
                        _tunti = Format(Hour(nowtimeOfInquiry), "00")
                        _minuutti = Format(Minute(nowtimeOfInquiry), "00")
                        _sekunti = Format(Second(nowtimeOfInquiry), "00")
                        _timeStampStringi = _vuosi & _kuukausi & _paivays & _tunti & _minuutti & _sekunti

                        st = _id + "+" + _timeStampStringi + "+" + _avain

                        bytes = globalit.Byteiksi(st)
                        hash = dSHA256.ComputeHash(bytes)

                        digestString = globalit.Bytes_To_Hex(hash)

                        If gTesti Then
                            urlNoudettuRajattu = My.Settings.ApixTestiTerminal & "/download" _
                                & "?SID=" & _id _
                                & "&t=" & _timeStampStringi _
                                & "&d=SHA-256:" & digestString
                        Else
                            urlNoudettuRajattu = My.Settings.ApixTerminal & "/download" _
                                & "?SID=" & _id _
                                & "&t=" & _timeStampStringi _
                                & "&d=SHA-256:" & digestString
                        End If

                        Dim client2 As System.Net.Http.HttpClient = New System.Net.Http.HttpClient()
                        Dim request2 As System.Net.Http.HttpRequestMessage = New System.Net.Http.HttpRequestMessage()
                        request2.RequestUri = New Uri(urlNoudettuRajattu)
                        request2.Method = System.Net.Http.HttpMethod.Get

                        Dim response2 = Await client2.SendAsync(request2)
                        ' The body is read as raw bytes because it is the zip file itself, which
                        ' is written to disk unchanged.
                        Dim responseBodyAsBytes2() As Byte = Await response2.Content.ReadAsByteArrayAsync()
                        client2.Dispose()

                        Dim _zipinnimi As String
                        ' Example: DocumentID "7", SenderName "A:B" and amount "12.50" give
                        ' "7_A:B_<due>_12,50.zip", which TiedostonimenOsa turns into
                        ' "7_A_B_<due>_12,50.zip". The dot in the amount becomes a comma.
                        _zipinnimi = "" & _documentId & "_" & _senderName & "_" & _dueDate & "_" & _amountToPay.Replace(".", ",") & ".zip"
                        _zipinnimi = TiedostonimenOsa(_zipinnimi)
                        File.WriteAllBytes(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\" & _lahettajaKansio & "\" & _zipinnimi, responseBodyAsBytes2)

                        ' Pura lasku ja lue invoice.xml:n sisältö merkkijonoon
                        Dim _tiedostonimi As String = globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\" & _lahettajaKansio & "\" & _zipinnimi
                        ' The unpack folder is the zip path minus its last four characters,
                        ' ".zip", so "...\7_x.zip" unpacks into "...\7_x".
                        Dim _kansio As String = _tiedostonimi.Substring(0, _tiedostonimi.Length - 4)

                        ' Jo aiemmin purettu kansio poistetaan ennen uutta purkua
                        If System.IO.Directory.Exists(_kansio) Then
                            ' Directory.Delete without the recursive flag needs an empty folder,
                            ' which is why the folder's files are deleted one by one first.
                            Dim tiedostonimet As String() = System.IO.Directory.GetFiles(_kansio)
                            For Each tiedostonimi As String In tiedostonimet
                                lblStatus.Text = "D7/Poistetaan tiedosto " & tiedostonimi
                                System.IO.File.Delete(tiedostonimi)
                                lblStatus.Text = "D7/Poistettu tiedosto " & tiedostonimi
                            Next
                            lblStatus.Text = "D8/Poistetaan kansio " & _kansio
                            System.IO.Directory.Delete(_kansio)
                            lblStatus.Text = "D8/Poistettu kansio " & _kansio
                        End If

                        ' ExtractToDirectory throws when a target file already exists, so the
                        ' cleanup above is what lets a repeated download unpack again.
                        System.IO.Compression.ZipFile.ExtractToDirectory(_tiedostonimi, _kansio)
                        lblStatus.Text = "D9/Luetaan kokosisalto " & _kansio & "\invoice.xml"

                        ' Each invoice.xml is read with code page 1252 and gets line breaks
                        ' between adjacent tags. The texts are simply concatenated, so with
                        ' several invoices the result holds several XML documents one after
                        ' another.
                        kokosisalto = kokosisalto & File.ReadAllText(_kansio & "\invoice.xml", System.Text.Encoding.GetEncoding(1252)).Replace("><", ">" & vbCrLf & "<")
                        lblStatus.Text = "D9/Luettu kokosisalto " & _kansio & "\invoice.xml"

                    End If

                    ' Nollataan arvot, jotta niitä ei jää seuraavalle laskulle
                    _id = ""
                    _status = ""
                    _avain = ""
                    _documentId = ""
                    _senderName = ""
                    _amountToPay = ""
                    _dueDate = ""
                End If

            Next

            ' The combined file is written with the same code page and named after the last
            ' timestamp used. It is written and opened even when no document passed the filters,
            ' in which case it is empty.
            File.WriteAllText(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\" & _lahettajaKansio & "\finvoice_" & _timeStampStringi & ".xml", kokosisalto,
                              System.Text.Encoding.GetEncoding(1252))
            Process.Start(globalit.AinHakesto() & globalit.gYmparisto & "\noudetut\" & _lahettajaKansio & "\finvoice_" & _timeStampStringi & ".xml")
        End If

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each character listed by Path.GetInvalidFileNameChars is replaced with '_', so the length
    ''' stays the same. On Windows "A:B?.zip" becomes "A_B_.zip", and both path separators are
    ''' replaced, so the result stays a single file name.
    ''' </summary>
    Private Shared Function TiedostonimenOsa(nimi As String) As String
        For Each c As Char In Path.GetInvalidFileNameChars()
            nimi = nimi.Replace(c, "_"c)
        Next
        Return nimi
    End Function

End Class
