''' <summary>
''' Holds public module-wide state shared across the program; VersioAseta assigns a fixed string to
''' gVersioPvm.
''' </summary>
Module versio
Public gKaynnistettyMuustaTaldaniaOhjelmasta As Boolean    'True, jos kutsuttu muusta Taldania-ohjelmasta
Public gParams() as string                           ' 06.04.2022
Public gKomentoriviParametrit() as String            ' 18.04.2022

Public Sub VersioAseta()
   gVersioPvm     = "30.8.2022/8"
End Sub
End Module
