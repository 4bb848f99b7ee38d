' Shared helper module. It converts between text, bytes and hex using the platform default
' encoding, checks paths and files, and sets up a fixed folder tree on the drive root. It also has
' small parsers that read a tag value from an XML line, test or filter digit strings, and turn a
' number string with mixed "." and "," separators into a Double. The Public g-fields hold
' program-wide state. The private i_ and s_ fields are scratch storage reused by several
' functions, so they carry no meaning between calls and two of those functions must not run at the
' same time. The functions do not depend on each other, so no call order is needed.
Imports System.IO

Module globalit


    Public gTesti As Boolean ' mikä ympäristö
    Public gVersioPvm As String


    Public gPeruuta As Boolean ' Undo / lopputoiminnot true suoritellaan
    Public gKokoLaskunZippi As String

    Public gYtunnus As String ' yrityksen tunnus...
    Public gYmparisto As String ' ympäristö jossa operoidaan

    ''' <summary>
    ''' Scratch variables shared by fe_PaljasHakemisto, fe_taginArvo and fe_yleisVal; each function
    ''' sets the ones it uses before reading them.
    ''' </summary>
    Dim i_kelpo As Integer
    Dim i_pos As Integer
    Dim i_pos1 As Integer
    Dim i_pos2 As Integer


    Dim s_apuAlku As String

    Dim s_lapi As String
    Dim i_pituus As Integer
    Dim i_luku As Integer

    Dim s_tu As String
    Dim i_lkm As Integer
    Dim i_eka As Integer

    Dim s_kasaakasaan As String

    Public gkomentorivi As String

    ''' <summary>
    ''' Returns Nothing for Nothing input. Otherwise it encodes with Encoding.Default, so the bytes
    ''' depend on the platform's default encoding and must be decoded with the same one, as
    ''' Tekstiksi does.
    ''' </summary>
    Public Function Byteiksi(ByVal s As String) As Byte()
        Dim abta As Byte() = Nothing

        If Not IsNothing(s) Then
            abta = System.Text.Encoding.Default.GetBytes(s)
        End If

        Byteiksi = abta
    End Function


    Public Function Tekstiksi(ByVal b As Byte()) As String
        Dim s_Uusi As String = ""
        s_Uusi += System.Text.Encoding.Default.GetChars(b)

        Tekstiksi = s_Uusi
    End Function


    ''' <summary>
    ''' Hex gives uppercase digits without a leading zero, so each byte is padded to two characters
    ''' and the result lowercased; e.g. bytes 10, 255 give "0aff". The output is always twice the
    ''' input length.
    ''' </summary>
    Function Bytes_To_Hex(ByVal bytes_Input As Byte()) As String
        ' 9.7.2013 32 + äö testatty
        Dim sb As New Text.StringBuilder(bytes_Input.Length * 2)
        Dim s_kas As String

        For Each b As Byte In bytes_Input
            s_kas = Hex(b)
            If s_kas.Length = 1 Then
                s_kas = "0" & s_kas
            ElseIf s_kas.Length = 0 Then
                s_kas = "00" & s_kas
            End If
            sb.Append(s_kas)
        Next
        Return sb.ToString().ToLower
    End Function


    Public Function fe_PaljasHakemisto(polku As String) As String
        ' Ottaa hakemistosta hakemiston nimen pois  '02.11.2016

        On Error GoTo kaa
        ' Scans backwards from the last character until a backslash is found; i_luku then counts
        ' that backslash too, so Left drops it. E.g. "C:\a\b.txt" (length 10) stops at position 5
        ' with i_luku = 6, giving Left 4 = "C:\a". With no backslash the result is "", and on
        ' error the function returns Nothing.
        i_kelpo = 0
        i_pituus = Len(polku)
        i_luku = 0
hh:
        If i_luku < i_pituus And i_kelpo = 0 Then
            If (Mid(polku, i_pituus - i_luku, 1) = "\") Then
                i_kelpo = -1
            End If
            i_luku = i_luku + 1
            GoTo hh
        End If

        Return Left(polku, i_pituus - i_luku)
kaa:
    End Function


    ''' <summary>
    ''' Any exception from the check is swallowed and reported as False; the return type is
    ''' undeclared, so callers get a Boolean boxed as Object.
    ''' </summary>
    Public Function fe_onkotiedosto(td As String)
        Dim l_onko As Boolean = False
        Try
            If File.Exists(td) Then l_onko = True
        Catch
        End Try

        Return l_onko
    End Function

    Public Sub Zippaa()
        Dim aloitusHakemisto As String = "c:\example\start"
        Dim zipHakemisto As String = "c:\example\result.zip"
        Dim uusiHakemisto As String = "c:\example\extract"

        ' The old archive and extract folder are removed first, because CreateFromDirectory fails
        ' if the zip file exists and ExtractToDirectory fails on files already present in the
        ' target.
        If File.Exists(zipHakemisto) Then File.Delete(zipHakemisto)
        If Directory.Exists(uusiHakemisto) Then Directory.Delete(uusiHakemisto, True)
        System.IO.Compression.ZipFile.CreateFromDirectory(aloitusHakemisto, zipHakemisto)
        System.IO.Compression.ZipFile.ExtractToDirectory(zipHakemisto, uusiHakemisto)
    End Sub


    Public Function AinHakesto() As String ' Juuri tuotannon loppupää, myös testauksessa samanlainen?
        ' Builds the base folder on the root of the drive the program starts from and makes sure
        ' the test and production subtrees exist, so callers can write into them right away; the
        ' returned path ends with a backslash for concatenation.
        Dim s_aina As String = Path.GetPathRoot(Application.StartupPath) & "asteriax\"

        If Not Directory.Exists(s_aina) Then Directory.CreateDirectory(s_aina)
        If Not Directory.Exists(s_aina & "testi\") Then Directory.CreateDirectory(s_aina & "testi\")
        If Not Directory.Exists(s_aina & "testi\lahetetyt\") Then Directory.CreateDirectory(s_aina & "testi\lahetetyt\")
        If Not Directory.Exists(s_aina & "testi\lahetetyt_zipit\") Then Directory.CreateDirectory(s_aina & "testi\lahetetyt_zipit\")
        If Not Directory.Exists(s_aina & "testi\noudetut\") Then Directory.CreateDirectory(s_aina & "testi\noudetut\")

        If Not Directory.Exists(s_aina & "tuotanto\") Then Directory.CreateDirectory(s_aina & "tuotanto\")
        If Not Directory.Exists(s_aina & "tuotanto\lahetetyt\") Then Directory.CreateDirectory(s_aina & "tuotanto\lahetetyt\")
        If Not Directory.Exists(s_aina & "tuotanto\lahetetyt_zipit\") Then Directory.CreateDirectory(s_aina & "tuotanto\lahetetyt_zipit\")
        If Not Directory.Exists(s_aina & "tuotanto\noudetut\") Then Directory.CreateDirectory(s_aina & "tuotanto\noudetut\")

        Return s_aina

    End Function

    Public Function fe_taginArvo(rivi As String, tag As String) As String
        '    Palauttaa xml-rivin tagin arvon.
        'Jos annetaan tag = "atu", palauttaa arvon, mikä on tagitettuna

        '<atu>000000000777</atu>

        'datasta menee aina alkutagin perässä olevaan kulmasulkuun asti,
        'datan loppuna näkyy jotain tagin loppua XFO:n päässä "</atu>"

        On Error GoTo pielessa
        s_apuAlku = ""
        ' The search ignores case and matches "<tag" as a prefix, so a longer tag name starting
        ' with the same letters also matches. The value runs from after the next ">" up to the
        ' closing tag: for "<atu>000000000777</atu>" i_pos = 1, i_pos1 = 6, i_pos2 = 18, giving
        ' Mid(rivi, 6, 12). With no opening tag or no ">" the result is "".
        i_pos = InStr(LCase(rivi), "<" & LCase(tag))
        If i_pos > 0 Then
            i_pos1 = InStr(i_pos, rivi, ">")
            If i_pos1 > 0 Then
                i_pos1 = i_pos1 + 1
                i_pos2 = InStr(i_pos1, LCase(rivi), "</" & LCase(tag))
                If i_pos2 > 0 Then
                    ' lasketaan
                    i_pos2 = i_pos2
                End If
                s_apuAlku = Mid(rivi, i_pos1, i_pos2 - i_pos1)
            End If
        End If
        Return s_apuAlku
' Any error shows its description in a message box and the function returns Nothing.
pielessa:
        MsgBox(Err.Description)
    End Function

    Public Function fe_vainNumeroita(a As String) As Boolean
        ' varmistaa, että merkkijono on vain numeroista koostuva.
        ' Jos ei ole, niin kyyti tauolle?
        Dim l_onko As Boolean
        ' The result is True only when every character is an ASCII digit; an empty string returns
        ' False because the loop never runs. E.g. "12a" sets True twice, then False at "a".
        For ii As Integer = 0 To a.Length - 1
            Select Case a.Substring(ii, 1)
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"

                Case Else
                    l_onko = False
                    Exit For
            End Select
            l_onko = True
        Next

        Return l_onko
    End Function
    Public Function fe_pelkinNumeroin(a As String) As String
        ' jättää pois muut paitsi numerot
        Dim s_aku As String = ""
        ' Keeps ASCII digits in order and drops everything else, so "12 345,67" gives "1234567"
        ' and an empty input gives "".
        For ii As Integer = 0 To a.Length - 1
            Select Case a.Substring(ii, 1)
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    s_aku = s_aku & a.Substring(ii, 1)
                Case Else
                    s_aku = s_aku
            End Select
        Next

        Return s_aku
    End Function


    Public Function fe_yleisVal(lukuMerkkijono As String) As Double ' Kelpaa? 2013-02-03, toimii, ainakin näpeillä kootulla paketilla....
        ' tutkiskelukorento
        ' Hyvä homma, mutta eihän tämä systeemille sovi kun luvut vaihtuu kesken ajon :(
        ' kesken ajon ei vaihda, yhden laskun sisällä, mutta kohta laskuja vaihtuu.
        ' systeemi on jäykkä, ja luottaa siihen, että pankilla on vakio.

        On Error GoTo pielessa

        ' First counts every "." and "," in the input; each loop cuts the string just after the
        ' separator it found.
        i_lkm = 0

        s_kasaakasaan = lukuMerkkijono

        Dim tark As Integer = InStr(s_kasaakasaan, ".")


        While tark > 0
            i_lkm = i_lkm + 1
            s_kasaakasaan = Right(s_kasaakasaan, Len(s_kasaakasaan) - tark)
            tark = InStr(s_kasaakasaan, ".")
        End While

        s_kasaakasaan = lukuMerkkijono

        tark = InStr(s_kasaakasaan, ",")


        While tark > 0
            i_lkm = i_lkm + 1
            s_kasaakasaan = Right(s_kasaakasaan, Len(s_kasaakasaan) - tark)
            tark = InStr(s_kasaakasaan, ",")
        End While

        ' nyt i_lkm sisältää pisteen(.,) määrän.
        ' sitten se jakso - ei lasketa vain näin...
        s_tu = ""
        ' Rebuilds the number, dropping spaces and every separator except the last, which becomes
        ' "." for Val. E.g. "1.234,56" counts 2; the "." brings the count to 1 and is dropped, the
        ' "," brings it to 0 and becomes ".", so s_tu = "1234.56" and Val gives 1234.56. The last
        ' separator is always taken as decimal, so "1,234" becomes 1.234.
        For i_eka = 1 To Len(lukuMerkkijono)
            s_lapi = Mid(lukuMerkkijono, i_eka, 1)

            Select Case s_lapi
                Case " "
                    s_tu = s_tu
                Case ".", ","
                    i_lkm = i_lkm - 1

                    If i_lkm = 0 Then
                        s_tu = s_tu & "."
                    End If
                Case Else
                    s_tu = s_tu & s_lapi
            End Select

        Next

        ' Val reads up to the first character it cannot parse, and any error returns 0.
        Return Val(s_tu)
pielessa:
        Return 0
    End Function

End Module
