''' <summary>
''' Runs the whole setup against a fresh package copy per test, typing a target into the dialog,
''' clicking "Installieren" and answering the message boxes from the test thread. The cases cover a
''' full install, damaged or incomplete packages, a running program, an undecryptable file, an
''' uncreatable target and the preset target. xUnit calls Dispose after each test to remove the
''' Desktop shortcut. Paths mix / and \ because Mono treats a backslash as part of a file name.
''' </summary>
Public Class InstallationTests
	Implements System.IDisposable

	Private Shared strDesktopVerknüpfung As String = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) + "\WinStripe.lnk"
	Private Const strLaufendesProgramm As String = "Aktive WinStripe-Instanz gefunden..."

	''' <summary>
	''' Removes the shortcut that a run puts on the Desktop of the user running the tests.
	''' </summary>
	Public Sub Dispose() Implements System.IDisposable.Dispose
		' File.Delete does nothing when the file is absent, as after a run that stopped before its
		' shortcuts.
		System.IO.File.Delete(strDesktopVerknüpfung)
	End Sub

	<Xunit.Fact()> _
	Public Sub Installation_EntpacktDateienUndLegtBenutzerordnerUndVerknüpfungenAn()
		Dim strZiel As String = NeuesPaket() + "/ziel"
		Dim objFormular As frmInstallation = ZeigeDialog(New Start)
		Xunit.Assert.Equal("WinStripe-Installation 1.2.65", objFormular.Text)
		Xunit.Assert.Equal(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) + "\VALVAVAN\WinStripe", Feld(objFormular).Text)
		Installiere(objFormular, strZiel)
		Dim lstWarnungen As List(Of String) = SchließeAb()
		Xunit.Assert.True(WarteBisGeschlossen(objFormular))
		Xunit.Assert.Equal("Platzhalter: steht hier fuer das installierte Programm." + vbLf, System.IO.File.ReadAllText(strZiel + "\winstripe.exe"))
		Xunit.Assert.Equal("Platzhalter: eine Datei im Unterordner Daten." + vbLf, System.IO.File.ReadAllText(strZiel + "\Daten\liesmich.txt"))
		Dim prbFortschritt As System.Windows.Forms.ProgressBar = objFormular.Controls.OfType(Of System.Windows.Forms.ProgressBar).First
		' The package has two files, so the progress ends at 2 of 2.
		Xunit.Assert.Equal({2, 2}, {prbFortschritt.Value, prbFortschritt.Maximum})
		' Mono can't set NTFS rights, so each user folder is made and then warned about.
		Xunit.Assert.Equal(3, lstWarnungen.Count)
		' The warnings come in NTFSRechte order, each ending in CRLF plus "NTFS " and the folder
		' name, while the folder itself exists.
		For i As Integer = 0 To 2
			Xunit.Assert.True(System.IO.Directory.Exists(strZiel + "\" + AutoGen.NTFSRechte()(i)))
			Xunit.Assert.EndsWith(vbCrLf + "NTFS " + AutoGen.NTFSRechte()(i), lstWarnungen(i))
		Next
		' Each .lnk is read as three lines: TargetPath, WorkingDirectory and Description. One
		' array therefore checks both the Desktop link and the one in the Programs\WinStripe
		' subfolder.
		Dim astrVerknüpfung() As String = {strZiel + "\winstripe.exe", strZiel, "WinStripe starten"}
		Xunit.Assert.Equal(astrVerknüpfung, System.IO.File.ReadAllLines(strDesktopVerknüpfung))
		Xunit.Assert.Equal(astrVerknüpfung, System.IO.File.ReadAllLines(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) + "\WinStripe\WinStripe.lnk"))
	End Sub

	<Xunit.Fact()> _
	Public Sub FehlerhaftesPaket_EndetMitMeldungOhneZuEntpacken()
		' Each key breaks a fresh package before the dialog runs, and its value is the caption of
		' the single message box expected. A missing 1.dat or SHELLLNK.TLB reads as incomplete,
		' and a changed 2.dat as damaged.
		Dim Fälle As New Dictionary(Of Action(Of String), String) From { _
			{Sub(strOrdner) System.IO.File.Delete(strOrdner + "/1.dat"), "Installationspaket unvollständig!"}, _
			{Sub(strOrdner) System.IO.File.Delete(strOrdner + "/SHELLLNK.TLB"), "Installationspaket unvollständig!"}, _
			{Sub(strOrdner)
				 Dim abytDaten() As Byte = System.IO.File.ReadAllBytes(strOrdner + "/2.dat")
				 ' XOR with 1 flips the lowest bit of byte 5, so the file's length and presence
				 ' stay the same and only its content differs.
				 abytDaten(5) = abytDaten(5) Xor CByte(1)
				 System.IO.File.WriteAllBytes(strOrdner + "/2.dat", abytDaten)
			 End Sub, "Installationsprogramm beschädigt!"}}
		For Each Fall As KeyValuePair(Of Action(Of String), String) In Fälle
			Dim strOrdner As String = NeuesPaket()
			Fall.Key.Invoke(strOrdner)
			Dim objFormular As frmInstallation = ZeigeDialog(New Start)
			Installiere(objFormular, strOrdner + "/ziel")
			Antworte(Fall.Value)
			Xunit.Assert.True(WarteBisGeschlossen(objFormular))
			' The pattern "ziel*" also catches files named "ziel\...", showing that nothing of the
			' target was written before the setup stopped.
			Xunit.Assert.Empty(System.IO.Directory.GetFileSystemEntries(strOrdner, "ziel*"))
		Next
	End Sub

	<Xunit.Fact()> _
	Public Sub LaufendesProgramm_AbbrechenEndetIgnorierenInstalliert()
		Dim strOrdner As String = NeuesPaket()
		' A copy of /bin/sleep named winstripe, run for 60 seconds, acts as the running program.
		System.IO.File.Copy("/bin/sleep", strOrdner + "/winstripe")
		Dim objProgramm As System.Diagnostics.Process = System.Diagnostics.Process.Start(strOrdner + "/winstripe", "60")
		Try
			Dim objFormular As frmInstallation = ZeigeDialog(New Start)
			Installiere(objFormular, strOrdner + "/ziel")
			Antworte(strLaufendesProgramm, System.Windows.Forms.DialogResult.Abort)
			' Abort asks for confirmation, and Yes ends the setup before anything is unpacked.
			Antworte("Installation abbrechen", System.Windows.Forms.DialogResult.Yes)
			Xunit.Assert.True(WarteBisGeschlossen(objFormular))
			Xunit.Assert.Empty(System.IO.Directory.GetFileSystemEntries(strOrdner, "ziel*"))

			objFormular = ZeigeDialog(New Start)
			Installiere(objFormular, strOrdner + "/ziel")
			' Ignore lets the same package install despite the running process.
			Antworte(strLaufendesProgramm, System.Windows.Forms.DialogResult.Ignore)
			SchließeAb()
			Xunit.Assert.True(System.IO.File.Exists(strOrdner + "/ziel\winstripe.exe"))
		Finally
			objProgramm.Kill()
		End Try
	End Sub

	<Xunit.Fact()> _
	Public Sub NichtEntschlüsselbareDatei_WarntUndInstalliertDenRest()
		Dim strZiel As String = NeuesPaket() + "/ziel"
		Dim objStart As New Start
		Dim objDatei As Datei = objStart.Dateien(1)
		' Only the second entry's key is swapped for another 32-byte array, leaving its hash
		' untouched. The run's first warning must end in "CP 2", while winstripe.exe still
		' installs.
		objStart.Dateien(1) = New Datei(objDatei.CodeName, objDatei.Name, objDatei.Hash, New Byte(31) {}, objDatei.IV)
		Installiere(ZeigeDialog(objStart), strZiel)
		Xunit.Assert.EndsWith(vbCrLf + "CP 2", SchließeAb()(0))
		Xunit.Assert.True(System.IO.File.Exists(strZiel + "\winstripe.exe"))
	End Sub

	<Xunit.Fact()> _
	Public Sub ZielverzeichnisNichtErstellbar_GibtFeldUndKnopfWiederFrei()
		Dim strOrdner As String = NeuesPaket()
		' ErstelleZielverzeichnis creates "<Ordner>/datei\\ziel", where a file stands in the way.
		System.IO.File.WriteAllText(strOrdner + "/datei\\ziel", "")
		Dim objFormular As frmInstallation = ZeigeDialog(New Start)
		Installiere(objFormular, strOrdner + "/datei\ziel")
		Antworte("Zielverzeichnis ungültig!")
		Dim datEnde As Date = Now.AddSeconds(30)
		' Polls because Sperre(False) reaches the form through Invoke only after the message box
		' has closed.
		While (Feld(objFormular).Enabled And Knopf(objFormular).Enabled) = False And Now < datEnde
			System.Threading.Thread.Sleep(50)
		End While
		Xunit.Assert.True(Feld(objFormular).Enabled And Knopf(objFormular).Enabled)
		Xunit.Assert.False(System.IO.File.Exists(strOrdner + "/datei\ziel\winstripe.exe"))
		' The form lives on the dialog's STA thread, so it is closed through Invoke.
		objFormular.Invoke(Sub() objFormular.Close())
	End Sub

	<Xunit.Fact()> _
	Public Sub Zielverzeichnis_WirdAuchNebenGleichnamigemOrdnerImArbeitsordnerAngelegt()
		Dim strOrdner As String = NeuesPaket()
		System.IO.Directory.CreateDirectory(strOrdner + "/WinStripe")
		' Under Mono the preset target "\VALVAVAN\WinStripe" makes "\\VALVAVAN", then "\\VALVAVAN\WinStripe".
		Xunit.Assert.True(Funktionen.ErstelleZielverzeichnis("\VALVAVAN\WinStripe"))
		Xunit.Assert.True(System.IO.Directory.Exists(strOrdner + "/\\VALVAVAN\WinStripe"))
	End Sub
End Class
