''' <summary>
''' Stand-in for the Windows shell's WScript.Shell, a host that is not rebuilt here. It is compiled
''' into the setup only where the build does not run on Windows, and has only what the setup calls:
''' the shortcut's Save writes TargetPath, WorkingDirectory and Description as lines to its path.
''' </summary>
<System.Runtime.InteropServices.ProgId("WScript.Shell")> _
Public Class Shell
	Public Function CreateShortcut(ByVal Pfad As String) As ShellVerknüpfung
		Return New ShellVerknüpfung(Pfad)
	End Function
End Class

Public Class ShellVerknüpfung
	Private strPfad As String

	Public Sub New(ByVal Pfad As String)
		Me.strPfad = Pfad
	End Sub

	Public Property TargetPath As String
	Public Property WorkingDirectory As String
	Public Property Description As String

	Public Sub Save()
		System.IO.File.WriteAllLines(Me.strPfad, New String() {Me.TargetPath, Me.WorkingDirectory, Me.Description})
	End Sub
End Class
