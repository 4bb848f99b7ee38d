' The main window's Apix calls against the Apix stand-in, as a user runs them.
Public Class ApixTests
    Inherits ApixKaytto

    <Fact>
    Sub AddCompanyStoresItsTransferIdsAndName()
        Ikkunassa(
            Sub(ikkuna)
                ' Starts a watcher that answers every message box with OK, so no box left open by
                ' the cancelled step can block the steps after it.
                Viestit()
                ' Snapshot of the data folder, compared after the cancel to show that cancelling
                ' the credentials dialog adds or removes no file.
                Dim ennen = Directory.GetFiles(Hakemisto)
                ' The watcher must be registered before the click: its timer is what clicks
                ' Peruuta once the credentials dialog is visible, and it stops after that one
                ' answer.
                KunAukeaa(Function(f) TypeOf f Is frmKayttajatunnusJaSalasana, Sub(f) Paina(f, "Peruuta"))
                ikkuna.cmdNoudaTransferID.PerformClick()
                Assert.Equal(ennen, Directory.GetFiles(Hakemisto))
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
                ' The reply kept in the data folder holds Value elements told apart by their type
                ' attribute; the lambda below picks the first Value of the type asked for, and
                ' First throws if none matches, which fails the test.
                Dim vastaus = XDocument.Load(Hakemisto & "~response_xferid2.txt")
                Dim arvo = Function(tyyppi As String) vastaus.Descendants("Value").First(Function(v) v.@type = tyyppi).Value
                ' The reply's TransferID, TransferKeyFromService and TransferKeyFromApp must come
                ' back from the window's three readers for the same business id;
                ' TransferKeyFromApp is what LueUniqueCompanyId returns.
                Assert.Equal(arvo("TransferID"), ikkuna.LueTransferId("9900011-1"))
                Assert.Equal(arvo("TransferKeyFromService"), ikkuna.LueTransferKey("9900011-1"))
                Assert.Equal(arvo("TransferKeyFromApp"), ikkuna.LueUniqueCompanyId("9900011-1"))
                ' The company name is kept in a .nim file named by the business id.
                Assert.Equal("Myyjä Oy", File.ReadAllText(Hakemisto & "9900011-1.nim"))
                ' A second company, with a plus sign in its address, needs only a non-empty
                ' transfer id.
                Lisaa(ikkuna, "9900013-3", "Kolmas Oy", "kolmas+apix@esimerkki.example", "salasana3")
                Assert.NotEqual("", ikkuna.LueTransferId("9900013-3"))
            End Sub)
    End Sub

    <Fact>
    Sub AnErrorOrAnEmptyReplyWritesNoTransferIds()
        ' Port 0 lets the system pick a free loopback port; it is stopped again before the HTTP
        ' listener starts so that the HTTP listener can take that port.
        Dim vapaa As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        vapaa.Start()
        Dim tyhja As New Net.HttpListener
        tyhja.Prefixes.Add("http://127.0.0.1:" & CType(vapaa.LocalEndpoint, Net.IPEndPoint).Port & "/")
        vapaa.Stop()
        tyhja.Start()
        ' Only one BeginGetContext is issued, so only the first request is answered, with a closed
        ' response and no body.
        tyhja.BeginGetContext(Sub(r) tyhja.EndGetContext(r).Response.Close(), Nothing)
        Dim luetut As List(Of String) = Nothing
        Ikkunassa(
            Sub(ikkuna)
                ' Answers each message box with Yes where it has that button, otherwise OK.
                luetut = Viestit("Yes")
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
                ' Kept so the failed add below can be shown to leave the stored transfer ids as
                ' they were.
                Dim tunnukset = File.ReadAllText(Hakemisto & "9900011-1.idt")
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "väärä", False)
                ' Four messages by now: the first starts "Y-tunnus 9900011-1 on jo Asterissa." and
                ' the next three start "Virhe 4010", as checked after the window closes.
                Assert.True(Odota(Function() luetut.Count = 4))
                Assert.Equal(tunnukset, File.ReadAllText(Hakemisto & "9900011-1.idt"))
                ' Points the ApixApi setting at the empty-reply listener, with the trailing slash
                ' of its prefix removed.
                EvriVo.My.MySettings.Default("ApixApi") = tyhja.Prefixes.Single().TrimEnd("/"c)
                Lisaa(ikkuna, "9900013-3", "Kolmas Oy", "kolmas+apix@esimerkki.example", "salasana3", False)
                ' The empty reply gives a fifth message, "Virhe 200" followed by CRLF, and no .idt
                ' file is written for the company.
                Assert.True(Odota(Function() luetut.Count = 5))
                Assert.False(File.Exists(Hakemisto & "9900013-3.idt"))
            End Sub)
        ' Closed only after the window, so the listener is still up when the program calls it.
        tyhja.Close()
        Assert.StartsWith("Y-tunnus 9900011-1 on jo Asterissa.", luetut(0))
        Assert.All(luetut.Skip(1).Take(3), Sub(t) Assert.StartsWith("Virhe 4010", t))
        Assert.Equal("Virhe 200" & vbCrLf, luetut(4))
    End Sub

    <Fact>
    Sub BalanceEnablesTheShopOfItsEnvironment()
        Dim luetut As List(Of String) = Nothing
        Ikkunassa(
            Sub(ikkuna)
                luetut = Viestit()
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
                Lisaa(ikkuna, "9900012-2", "Ostaja Oy", "ostaja@esimerkki.example", "salasana2")
                ' With nothing selected the balance button gives only the message "Valitse tai
                ' syötä Y-tunnus".
                ikkuna.lstYtunnus.SelectedIndex = -1
                ikkuna.cmdKatsoPostimerkkisaldo.PerformClick()
                Valitse(ikkuna, "9900012-2")
                ' For 9900012-2 the reply is the billing-customer message, and the web shop button
                ' stays disabled.
                ikkuna.cmdKatsoPostimerkkisaldo.PerformClick()
                Assert.True(Odota(Function() luetut.Count = 2))
                Assert.False(ikkuna.cmdApixVerkkokauppa.Enabled)
                Valitse(ikkuna, "9900011-1")
                ' For 9900011-1 the message is "Saldo = 50", after which the web shop button is
                ' enabled and its click opens the production shop page.
                ikkuna.cmdKatsoPostimerkkisaldo.PerformClick()
                Assert.True(Odota(Function() luetut.Count = 3))
                ikkuna.cmdApixVerkkokauppa.PerformClick()
                Valitse(ikkuna, "9900012-2")
                ' Choosing another company disables the web shop button again.
                Assert.False(ikkuna.cmdApixVerkkokauppa.Enabled)
                ' The test environment keeps its own company list, so the seller is added again
                ' there before its balance is read.
                ikkuna.optTesti.PerformClick()
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
                Valitse(ikkuna, "9900011-1")
                ikkuna.cmdKatsoPostimerkkisaldo.PerformClick()
                Assert.True(Odota(Function() luetut.Count = 4 AndAlso ikkuna.cmdApixVerkkokauppa.Enabled))
                ikkuna.cmdApixVerkkokauppa.PerformClick()
                ' Only lines containing "//" count, so the production page and the test shop page
                ' are the two web openings.
                Assert.True(Odota(Function() Avattu().Count(Function(a) a.Contains("//")) = 2))
            End Sub)
        Assert.Equal("Valitse tai syötä Y-tunnus", luetut(0))
        Assert.StartsWith("Olet Apixin laskutusasiakas", luetut(1))
        Assert.Equal({"Saldo = 50", "Saldo = 50"}, luetut.Skip(2))
        Assert.Equal({"https://laskumappi.fi/#/login", "https://test-webshop.apix.fi/webshop"}, Avattu().Where(Function(a) a.Contains("//")))
    End Sub

    <Fact>
    Sub SendReportsEachInvoiceAndTakesAStampEach()
        ' Transfer ids for 9900019-9 that the service rejects, giving the "Siirtotunnus tai
        ' tiiviste ei kelpaa" report below.
        Tee("9900019-9.idt", "tuntematon" & vbLf & "avain" & vbLf & "tunnus")
        Dim luetut As List(Of String) = Nothing
        Ikkunassa(
            Sub(ikkuna)
                luetut = Viestit()
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
                ikkuna.txtLahetettavaZIP.Text = Paketti(Finvoice("9900011-1", "9900012-2", "9001", "9002"))
                ikkuna.cmdLahetaInvoiceZIP.PerformClick()
                ' With no company selected the send stops at the single "Valitse tai syötä
                ' Y-tunnus" message.
                Assert.True(Odota(Function() luetut.Count = 1))
                Valitse(ikkuna, "9900011-1")
                ' The outcome of a send comes as a report file that the program opens, not as a
                ' message box.
                Dim raportti = AvattuTeksti(Sub() ikkuna.cmdLahetaInvoiceZIP.PerformClick())
                Assert.Contains("Lähetys onnistui", raportti)
                Assert.Contains("Lasku 9001 toimitettu ostajan 9900012-2 verkkolaskuosoitteeseen", raportti)
                Assert.Contains("Lasku 9002 toimitettu ostajan 9900012-2 verkkolaskuosoitteeseen", raportti)
                ikkuna.cmdKatsoPostimerkkisaldo.PerformClick()
                ' One stamp is taken per invoice: after the two invoices sent here the balance
                ' reads 48, two below the 50 the balance test reads.
                Assert.True(Odota(Function() luetut.Count = 2))
                Valitse(ikkuna, "9900019-9")
                raportti = AvattuTeksti(Sub() ikkuna.cmdLahetaInvoiceZIP.PerformClick())
                Assert.Contains("Lähetys epäonnistui", raportti)
                Assert.Contains("Siirtotunnus tai tiiviste ei kelpaa", raportti)
            End Sub)
        ' Only two message boxes open in the whole test; both sends, including the failed one,
        ' report through opened files.
        Assert.Equal({"Valitse tai syötä Y-tunnus", "Saldo = 48"}, luetut)
    End Sub

    <Fact>
    Sub ReceiveFetchesNewOrAllInvoicesWithinTheDueDates()
        ' Received invoices are saved under the production environment in a folder named by the
        ' buyer's name and business id; it is removed after the test.
        Dim noudetut = Hakemisto & "tuotanto/noudetut/Ostaja Oy_9900012-2/"
        Poista(noudetut)
        Ikkunassa(
            Sub(ikkuna)
                Lisaa(ikkuna, "9900011-1", "Myyjä Oy", "myyja@esimerkki.example", "salasana1")
                Lisaa(ikkuna, "9900012-2", "Ostaja Oy", "ostaja@esimerkki.example", "salasana2")
                Valitse(ikkuna, "9900011-1")
                ikkuna.txtLahetettavaZIP.Text = Paketti(Finvoice("9900011-1", "9900012-2", "9101"))
                AvattuTeksti(Sub() ikkuna.cmdLahetaInvoiceZIP.PerformClick())
                Valitse(ikkuna, "9900012-2")
                ' Answers the fetch-limit dialog: all invoices or only those not yet fetched, with
                ' a date limit only when a start date is given and an end 30 days after the start;
                ' returns the text the program opens.
                Dim nouda = Function(kaikki As Boolean, alkaen As Date)
                                KunAukeaa(Function(f) TypeOf f Is frmNoutorajaus,
                                          Sub(f)
                                              Dim d = CType(f, frmNoutorajaus)
                                              d.optKaikki.Checked = kaikki
                                              d.optNoutamattomat.Checked = Not kaikki
                                              d.chkAikarajaus.Checked = alkaen <> Nothing
                                              ' A Date compared with Nothing is its default value,
                                              ' so Nothing means no limit and today's date fills
                                              ' the picker.
                                              d.dateAlkaen.Value = If(alkaen = Nothing, Date.Today, alkaen)
                                              d.datePaattyen.Value = d.dateAlkaen.Value.AddDays(30)
                                              Paina(d, "OK")
                                          End Sub)
                                Return AvattuTeksti(Sub() ikkuna.cmdVastaanotaLista.PerformClick())
                            End Function
                ' The first fetch of not-yet-fetched invoices returns invoice 9101 sent by the
                ' seller above.
                Assert.Contains("<InvoiceNumber>9101</InvoiceNumber>", nouda(False, Nothing))
                ' Each invoice is saved both as a zip and as an unpacked folder, named by invoice
                ' number, seller name, date and sum with a comma decimal.
                Assert.True(File.Exists(noudetut & "9101_Myyjä Oy_20270115_124,00.zip"))
                Assert.True(File.Exists(noudetut & "9101_Myyjä Oy_20270115_124,00/invoice.xml"))
                ' Fetched once, the invoice no longer counts as new, so the opened text is empty.
                Assert.Equal("", nouda(False, Nothing))
                ' Fetching all brings it back when the date window covers its date; the later
                ' window below leaves it out.
                Assert.Contains("<InvoiceNumber>9101</InvoiceNumber>", nouda(True, #1/1/2027#))
                Assert.Equal("", nouda(True, #2/1/2027#))
                Dim luetut = Viestit()
                ' Cancelling the fetch-limit dialog, together with no selection, ends in the
                ' single "Valitse tai syötä Y-tunnus" message.
                KunAukeaa(Function(f) TypeOf f Is frmNoutorajaus, Sub(f) Paina(f, "Peruuta"))
                ikkuna.lstYtunnus.SelectedIndex = -1
                ikkuna.cmdVastaanotaLista.PerformClick()
                Assert.True(Odota(Function() luetut.Count = 1))
                Assert.Equal("Valitse tai syötä Y-tunnus", luetut(0))
            End Sub)
    End Sub
End Class
