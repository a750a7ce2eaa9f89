' Returns fixed setup data through shared functions: two Verknüpfung entries for winstripe.exe (at
' Ort.Desktop and Ort.Startmenü_Ordner), version parts 1, 2 and 65, and the names User, Dokumente
' and Temp from NTFSRechte. Each list function builds a new list, so changing one result does not
' affect later calls.
Partial Public Class AutoGen
    Public Shared Function HoleVerknüpfungen() As List(Of Verknüpfung)
        Dim L As New List(Of Verknüpfung)
        L.Add(New Verknüpfung("WinStripe", "winstripe.exe", Ort.Desktop, "WinStripe starten"))
        L.Add(New Verknüpfung("WinStripe", "winstripe.exe", Ort.Startmenü_Ordner, "WinStripe starten"))
        Return L
    End Function
    Public Shared Function Hauptversion() As Integer
        Return 1
    End Function
    Public Shared Function Nebenversion() As Integer
        Return 2
    End Function
    Public Shared Function Buildnummer() As Integer
        Return 65
    End Function
    Public Shared Function NTFSRechte() As List(Of String)
        Dim L As New List(Of String)
        L.Add("User")
        L.Add("Dokumente")
        L.Add("Temp")
        Return L
    End Function
End Class
