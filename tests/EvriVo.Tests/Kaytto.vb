' Drives the program's windows on a thread of their own, and answers its modal windows from a
' timer, as a user would.
Public MustInherit Class Kaytto
    Implements IDisposable

    ' The program's data folder, and the file where the stand-in xdg-open notes what it opened.
    Protected Shared ReadOnly Hakemisto As String = AinHakesto()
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
        Dim polku = If(Path.IsPathRooted(nimi), nimi, Hakemisto.Replace("\", "/") & nimi)
        File.WriteAllText(polku, sisalto)
        tehdyt.Add(polku)
        Return polku
    End Function

    Protected Sub Poista(ParamArray polut() As String)
        tehdyt.AddRange(polut)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In tehdyt
            If File.Exists(p) Then File.Delete(p)
            If Directory.Exists(p) Then Directory.Delete(p, True)
        Next
    End Sub

    ' Opens the main window as the program does and runs the steps on its thread.
    Protected Shared Sub Ikkunassa(vaiheet As Action(Of frmPaaikkuna))
        Dim virhe As Exception = Nothing
        Dim saie As New Threading.Thread(
            Sub()
                Dim ikkuna As New frmPaaikkuna
                Try
                    ikkuna.Show()
                    Application.DoEvents()
                    vaiheet(ikkuna)
                Catch ex As Exception
                    virhe = ex
                Finally
                    ikkuna.Close()
                End Try
            End Sub)
        saie.SetApartmentState(Threading.ApartmentState.STA)
        saie.Start()
        saie.Join()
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

    ' Answers the next window that fits, once it is shown.
    Protected Shared Sub KunAukeaa(ehto As Func(Of Form, Boolean), vastaus As Action(Of Form))
        Dim ajastin As New Timer With {.Interval = 100}
        AddHandler ajastin.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Visible AndAlso ehto(f) Then
                        ajastin.Stop()
                        vastaus(f)
                        Exit For
                    End If
                Next
            End Sub
        ajastin.Start()
    End Sub

    ' Reads every message box that opens into the list and answers it with the button given.
    Protected Shared Function Viestit(Optional nappi As String = "OK") As List(Of String)
        Dim luetut As New List(Of String)
        Dim ajastin As New Timer With {.Interval = 100}
        AddHandler ajastin.Tick,
            Sub()
                For Each f As Form In Application.OpenForms
                    If f.Visible AndAlso f.GetType().Name = "MessageBoxForm" Then
                        luetut.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                        Paina(f, nappi)
                        Exit For
                    End If
                Next
            End Sub
        ajastin.Start()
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

    ' What the stand-in xdg-open was handed, one line an opening.
    Protected Shared Function Avattu() As String()
        Return If(File.Exists(Avatut), File.ReadAllLines(Avatut), New String() {})
    End Function
End Class
