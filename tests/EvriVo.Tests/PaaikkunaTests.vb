' The main window's company list, environments, web pages and file choice, as a user runs them.
Public Class PaaikkunaTests
    Inherits Kaytto

    Public Sub New()
        ' Three-line .idt files make companies; only 9900001-1 has a .nim name, and the testi-
        ' prefixed file belongs to the test environment.
        Tee("9900001-1.idt", "a" & vbLf & "b" & vbLf & "c")
        Tee("9900001-1.nim", "Eka Oy")
        Tee("9900002-2.idt", "a" & vbLf & "b" & vbLf & "c")
        Tee("testi-9900003-3.idt", "a" & vbLf & "b" & vbLf & "c")
    End Sub

    Private Shared Function Rivit(ikkuna As frmPaaikkuna) As List(Of String)
        Return ikkuna.lstYtunnus.Items.Cast(Of String).ToList()
    End Function

    <Fact>
    Sub StartListsProductionCompaniesWithTheirNames()
        Ikkunassa(
            Sub(ikkuna)
                ' Production is chosen at start.
                Assert.True(ikkuna.optTuotanto.Checked)
                Assert.Contains("9900001-1 / Eka Oy", Rivit(ikkuna))
                ' A company without a .nim file is shown with the placeholder name.
                Assert.Contains("9900002-2 / yrityksen nimi määrittelemättä", Rivit(ikkuna))
                Assert.DoesNotContain(Rivit(ikkuna), Function(r) r.StartsWith("9900003-3"))
            End Sub)
    End Sub

    <Fact>
    Sub SwitchingEnvironmentRefillsTheList()
        Ikkunassa(
            Sub(ikkuna)
                ikkuna.optTesti.PerformClick()
                Assert.Contains("9900003-3 / yrityksen nimi määrittelemättä", Rivit(ikkuna))
                ' Switching to test shows only test companies, and switching back shows only
                ' production ones again.
                Assert.DoesNotContain(Rivit(ikkuna), Function(r) r.StartsWith("9900001-1") Or r.StartsWith("9900002-2"))
                ikkuna.optTuotanto.PerformClick()
                Assert.Contains("9900001-1 / Eka Oy", Rivit(ikkuna))
                Assert.DoesNotContain(Rivit(ikkuna), Function(r) r.StartsWith("9900003-3"))
            End Sub)
    End Sub

    <Fact>
    Sub PresentationAndRegistrationOpenTheirPages()
        Ikkunassa(
            Sub(ikkuna)
                ikkuna.cmdApixLahetaEsittely.PerformClick()
                ' Each opening adds one line to the opened list, so the counts follow the clicks
                ' in order.
                Assert.True(Odota(Function() Avattu().Length = 1))
                ikkuna.cmdRekisteroidy.PerformClick()
                Assert.True(Odota(Function() Avattu().Length = 2))
                ikkuna.optTesti.PerformClick()
                ' In the test environment registration opens the test registration page.
                ikkuna.cmdRekisteroidy.PerformClick()
                Assert.True(Odota(Function() Avattu().Length = 3))
            End Sub)
        Assert.Equal({"https://taldania.example/finvoice-verkkolaskut-kun-apix-operoi/",
                      "https://registration.apix.fi", "https://test-registration.apix.fi"}, Avattu())
    End Sub

    <Fact>
    Sub BrowsePutsTheChosenFileIntoTheTextBox()
        ' A file outside the data folder, so the full rooted path is what the dialog must return;
        ' it is removed after the test.
        Dim valittu = Tee(Path.Combine(Path.GetTempPath(), "evrivo-laskut.zip"), "zip")
        Ikkunassa(
            Sub(ikkuna)
                ' The file dialog is found by its Open button, and its editable combo box takes
                ' the file name.
                KunAukeaa(Function(f) f.Controls.OfType(Of Button).Any(Function(b) b.Text = "Open"),
                          Sub(f)
                              f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = valittu
                              Paina(f, "Open")
                          End Sub)
                ikkuna.cmdSelaaLahetettava.PerformClick()
                ' Once the dialog returns, the chosen path is in the text box unchanged.
                Assert.Equal(valittu, ikkuna.txtLahetettavaZIP.Text)
            End Sub)
    End Sub
End Class
