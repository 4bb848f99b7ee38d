' Stand-in for the desktop's "open with the default application", compiled into EvriVo only off
' Windows: Mono cannot open a web address or a document with Process.Start. It takes the place of
' System.Diagnostics.Process for the program's Process.Start calls and hands the address or file
' to xdg-open.
Namespace Global.System.Diagnostics
    Friend Class Process
        Public Shared Sub Start(kohde As String)
            Shell("xdg-open """ & kohde.Replace("\", "/") & """")
        End Sub
    End Class
End Namespace
