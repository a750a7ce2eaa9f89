''' <summary>
''' Entry point and package description: builds the file and shortcut lists from AutoGen, shows the
''' installation form modally, and after it closes starts a silent msiexec uninstall of a fixed
''' product code. Ort gives the installer's own folder, and packaged file names are resolved against
''' it.
''' </summary>
Public Class Start
	Private objDateien As List(Of Datei)
	Private objVerknüpfungen As List(Of Verknüpfung)

	<STAThread()> _
	Public Shared Sub MAIN()
		System.Windows.Forms.Application.EnableVisualStyles()
		Dim Formular As New frmInstallation(New Start)
		Formular.ShowDialog()
		Dim psiUninstall As New System.Diagnostics.ProcessStartInfo
		psiUninstall.UseShellExecute = True
		psiUninstall.FileName = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System) + "\msiexec.exe"
		psiUninstall.Arguments = "/quiet /x {091CA659-8A02-4C2E-8476-22D1A4E172D3}"
		psiUninstall.CreateNoWindow = True
		' A major version above 5 requests elevation through the runas verb.
		If System.Environment.OSVersion.Version.Major > 5 Then
			psiUninstall.Verb = "runas"
		End If

		System.Diagnostics.Process.Start(psiUninstall)
	End Sub

	Public Sub New()
		Me.objDateien = AutoGen.HoleListe()
		Me.objVerknüpfungen = AutoGen.HoleVerknüpfungen()
	End Sub

	Public ReadOnly Property Dateien() As List(Of Datei)
		Get
			Return Me.objDateien
		End Get
	End Property

	Public ReadOnly Property Verknüpfungen() As List(Of Verknüpfung)
		Get
			Return Me.objVerknüpfungen
		End Get
	End Property

	Public ReadOnly Property Ort() As String
		Get
			Dim strOrt As String = System.Reflection.Assembly.GetExecutingAssembly.Location
			' Keeps the trailing backslash, so callers append file names directly.
			strOrt = strOrt.Substring(0, strOrt.LastIndexOf("\"c) + 1)
			Return strOrt
		End Get
	End Property
End Class
