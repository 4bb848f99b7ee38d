' Drives the program's windows on a thread of their own, and answers its modal windows from a
' timer, as a user would.
Public MustInherit Class Kaytto
    Implements IDisposable

    ' The program's data folder, and the file where the stand-in xdg-open notes what it opened.
    Protected Shared ReadOnly Hakemisto As String = AinHakesto().Replace("\", "/")
    Protected Shared ReadOnly Avatut As String = Path.Combine(Path.GetTempPath(), "evrivo-avatut.txt")
    Private ReadOnly tehdyt As New List(Of String)

    Shared Sub New()
        Dim kansio = Path.Combine(Path.GetTempPath(), "evrivo-xdg")
        Directory.CreateDirectory(kansio)
        File.WriteAllText(Path.Combine(kansio, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & Avatut & "'" & vbLf)
        Shell("chmod +x " & Path.Combine(kansio, "xdg-open"), AppWinStyle.Hide, True)
        Environment.SetEnvironmentVariable("PATH", kansio & ":" & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    Protected Sub New()
        File.Delete(Avatut)
    End Sub

    ' Writes a file in the data folder (or elsewhere), removed again after the test.
    Protected Function Tee(nimi As String, sisalto As String) As String
        Dim polku = If(Path.IsPathRooted(nimi), nimi, Hakemisto & nimi)
        File.WriteAllText(polku, sisalto)
        tehdyt.Add(polku)
        Return polku
    End Function

    Protected Sub Poista(ParamArray polut() As String)
        tehdyt.AddRange(polut)
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each p In tehdyt
            If File.Exists(p) Then File.Delete(p)
            If Directory.Exists(p) Then Directory.Delete(p, True)
        Next
    End Sub

    ' The windows' thread. Under Mono the WinForms synchronization context hands every Await's
    ' continuation to the first thread that made a window, so all tests run on this one.
    Private Shared ReadOnly tehtavat As New Concurrent.BlockingCollection(Of Action)
    Private Shared ReadOnly ikkunasaie As Threading.Thread = AloitaSaie()

    Private Shared Function AloitaSaie() As Threading.Thread
        Dim saie As New Threading.Thread(
            Sub()
                For Each tehtava In tehtavat.GetConsumingEnumerable()
                    tehtava()
                Next
            End Sub) With {.IsBackground = True}
        saie.SetApartmentState(Threading.ApartmentState.STA)
        saie.Start()
        Return saie
    End Function

    ' Opens the main window as the program does and runs the steps on the windows' thread.
    Protected Shared Sub Ikkunassa(vaiheet As Action(Of frmPaaikkuna))
        Dim virhe As Exception = Nothing
        Dim valmis As New Threading.ManualResetEventSlim()
        tehtavat.Add(
            Sub()
                Dim ikkuna As New frmPaaikkuna
                Try
                    ikkuna.Show()
                    Application.DoEvents()
                    vaiheet(ikkuna)
                Catch ex As Exception
                    virhe = ex
                Finally
                    ajastimet.ForEach(Sub(a) a.Dispose())
                    ajastimet.Clear()
                    ikkuna.Close()
                    valmis.Set()
                End Try
            End Sub)
        valmis.Wait()
        If virhe IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(virhe).Throw()
    End Sub

    ' Lets the windows work until the condition holds; False if it did not within the time.
    Protected Shared Function Odota(ehto As Func(Of Boolean), Optional sekunnit As Integer = 20) As Boolean
        Dim loppu = Date.Now.AddSeconds(sekunnit)
        Do Until ehto()
            If Date.Now > loppu Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Watches the shown windows until the test ends or the handler says it is done.
    Private Shared ReadOnly ajastimet As New List(Of Timer)

    Private Shared Sub Vahdi(kasittele As Func(Of Form, Boolean))
        Dim ajastin As New Timer With {.Interval = 100}
        AddHandler ajastin.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Visible).ToList()
                    If kasittele(f) Then ajastin.Stop()
                Next
            End Sub
        ajastimet.Add(ajastin)
        ajastin.Start()
    End Sub

    ' Answers the next window that fits, once it is shown.
    Protected Shared Sub KunAukeaa(ehto As Func(Of Form, Boolean), vastaus As Action(Of Form))
        Vahdi(Function(f)
                  If Not ehto(f) Then Return False
                  vastaus(f)
                  Return True
              End Function)
    End Sub

    ' Reads every message box that opens into the list and answers it with the button given, or
    ' OK where it has no such button.
    Protected Shared Function Viestit(Optional nappi As String = "OK") As List(Of String)
        Dim luetut As New List(Of String)
        Vahdi(Function(f)
                  If f.GetType().Name = "MessageBoxForm" Then
                      luetut.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                      Paina(f, If(f.Controls.OfType(Of Button).Any(Function(b) b.Text.Replace("&", "") = nappi), nappi, "OK"))
                  End If
                  Return False
              End Function)
        Return luetut
    End Function

    ' Clicks the button of the window whose text is the one given.
    Protected Shared Sub Paina(ikkuna As Control, teksti As String)
        For Each c As Control In ikkuna.Controls
            If TypeOf c Is Button AndAlso c.Text.Replace("&", "") = teksti Then
                CType(c, Button).PerformClick()
                Return
            End If
            Paina(c, teksti)
        Next
    End Sub

    ' Starts a process. Within the tests System.Diagnostics.Process also names the program's opener
    ' of stubs/Process.vb, so the real one is reached through its assembly.
    Protected Shared Function Kaynnista(ohje As ProcessStartInfo) As Object
        Return GetType(ProcessStartInfo).Assembly.GetType("System.Diagnostics.Process").
            GetMethod("Start", {GetType(ProcessStartInfo)}).Invoke(Nothing, {ohje})
    End Function

    ' Runs the step and returns the text of the file that the program then opens.
    Protected Shared Function AvattuTeksti(vaihe As Action) As String
        Dim ennen = Avattu().Length
        vaihe()
        Assert.True(Odota(Function() Avattu().Length > ennen))
        Return File.ReadAllText(Avattu().Last())
    End Function

    ' What the stand-in xdg-open was handed, one line an opening.
    Protected Shared Function Avattu() As String()
        Return If(File.Exists(Avatut), File.ReadAllLines(Avatut), New String() {})
    End Function
End Class
