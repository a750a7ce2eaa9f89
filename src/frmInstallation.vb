''' <summary>
''' The setup's dialog, created and shown by Start.MAIN. "Installieren" runs the installation on a
''' worker thread, as Funktionen sets the progress through Invoke and shows its message boxes there.
''' </summary>
Public Class frmInstallation
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Set once by the constructor. Its Verknüpfungen drive the shortcuts, and it is handed to
	''' Funktionen for checking and copying.
	''' </summary>
	Private objStart As Start
	Private lblZielverzeichnis As New System.Windows.Forms.Label
	Private txtZielverzeichnis As New System.Windows.Forms.TextBox
	Private prbFortschritt As New System.Windows.Forms.ProgressBar
	''' <summary>
	''' WithEvents lets btnInstallieren_Click attach through its Handles clause.
	''' </summary>
	Private WithEvents btnInstallieren As New System.Windows.Forms.Button

	Public Sub New(ByVal Start As Start)
		Me.objStart = Start
		' The title joins the three version parts with dots, so 1, 2 and 65 give
		' "WinStripe-Installation 1.2.65".
		Me.Text = "WinStripe-Installation " & AutoGen.Hauptversion() & "." & AutoGen.Nebenversion() & "." & AutoGen.Buildnummer()
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.ClientSize = New System.Drawing.Size(440, 124)
		Me.lblZielverzeichnis.SetBounds(12, 12, 416, 18)
		Me.lblZielverzeichnis.Text = "Zielverzeichnis:"
		Me.txtZielverzeichnis.SetBounds(12, 32, 416, 20)
		Me.txtZielverzeichnis.Text = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ProgramFiles) + "\VALVAVAN\WinStripe"
		Me.prbFortschritt.SetBounds(12, 60, 416, 20)
		Me.btnInstallieren.SetBounds(318, 88, 110, 26)
		Me.btnInstallieren.Text = "Installieren"
		Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblZielverzeichnis, Me.txtZielverzeichnis, Me.prbFortschritt, Me.btnInstallieren})
	End Sub

	''' <summary>
	''' Locks field and button before the worker starts, so a second click can't start a second
	''' installation. The target text is read here on the UI thread and reaches Installiere as the
	''' thread's Object argument.
	''' </summary>
	Private Sub btnInstallieren_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnInstallieren.Click
		Sperre(True)
		Dim thrInstallation As New System.Threading.Thread(AddressOf Installiere)
		thrInstallation.Start(Me.txtZielverzeichnis.Text)
	End Sub

	''' <summary>
	''' Runs on the worker thread, so the changes to the form made here go through Invoke, while the
	''' message boxes are shown from this thread.
	''' </summary>
	Private Sub Installiere(ByVal Zielverzeichnis As Object)
		Dim strZielverzeichnis As String = CStr(Zielverzeichnis)
		Dim objFortschritt As New Funktionen.SetzeFortschritt(AddressOf SetzeFortschritt)
		' ValidiereInstaller has already told the user why it failed.
		If Funktionen.ValidiereInstaller(Me.objStart, Me, objFortschritt) = False Then
			Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.Close))
			Return
		End If
		' On failure the dialog stays open: after the message box, Sperre(False) re-enables field
		' and button through Invoke so another target can be tried.
		If Funktionen.ErstelleZielverzeichnis(strZielverzeichnis) = False Then
			System.Windows.Forms.MessageBox.Show("Das Zielverzeichnis """ + strZielverzeichnis + """ kann nicht erstellt werden. Bitte wählen Sie ein anderes Zielverzeichnis.", "Zielverzeichnis ungültig!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
			Me.Invoke(New System.Action(Of Boolean)(AddressOf Sperre), False)
			Return
		End If
		' The steps run in order: files first, then the user folders, then the shortcuts that
		' point into the filled target.
		Funktionen.DateienKopieren(strZielverzeichnis, Me.objStart, Me, objFortschritt)
		ErstelleBenutzerordner(strZielverzeichnis)
		ErstelleVerknüpfungen(strZielverzeichnis)
		System.Windows.Forms.MessageBox.Show("Die Installation von WinStripe ist abgeschlossen.", "Installation abgeschlossen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1)
		Me.Invoke(New System.Windows.Forms.MethodInvoker(AddressOf Me.Close))
	End Sub

	''' <summary>
	''' Grants the built-in Users group, by its SID as group names differ by language, Modify
	''' rights on each user folder, inherited by its subfolders and files.
	''' </summary>
	Private Sub ErstelleBenutzerordner(ByVal Zielverzeichnis As String)
		' Each folder is created even when it already exists. A failure anywhere in one folder
		' gives a warning "NTFS <folder>", and the loop goes on with the next folder.
		For Each strOrdner As String In AutoGen.NTFSRechte()
			Try
				System.IO.Directory.CreateDirectory(Zielverzeichnis + "\" + strOrdner)
				Dim objRechte As System.Security.AccessControl.DirectorySecurity = System.IO.Directory.GetAccessControl(Zielverzeichnis + "\" + strOrdner)
				' ContainerInherit with ObjectInherit and no propagation limit makes the rule
				' apply to the folder itself, its subfolders and its files.
				objRechte.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing), System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
				System.IO.Directory.SetAccessControl(Zielverzeichnis + "\" + strOrdner, objRechte)
			Catch ex As Exception
				Funktionen.Fehlermeldung("NTFS " + strOrdner)
			End Try
		Next
	End Sub

	Private Sub ErstelleVerknüpfungen(ByVal Zielverzeichnis As String)
		For Each objVerknüpfung As Verknüpfung In Me.objStart.Verknüpfungen
			Try
				Dim strOrdner As String
				' Desktop and Startmenü_Einzel place the link directly in their folder. Any other
				' Ort makes a Programs subfolder named like the shortcut, for example
				' Programs\WinStripe\WinStripe.lnk.
				Select Case objVerknüpfung.Ort
					Case Ort.Desktop
						strOrdner = System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)
					Case Ort.Startmenü_Einzel
						strOrdner = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs)
					Case Else
						strOrdner = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Programs) + "\" + objVerknüpfung.Name
						System.IO.Directory.CreateDirectory(strOrdner)
				End Select
				' Late-bound through the WScript.Shell ProgId. The link targets
				' "<Zielverzeichnis>\<Dateiname>" with the target folder as working directory; any
				' failure warns "LNK <Name>" and the next shortcut follows.
				Dim objShell As Object = CreateObject("WScript.Shell")
				Dim objLnk As Object = objShell.CreateShortcut(strOrdner + "\" + objVerknüpfung.Name + ".lnk")
				objLnk.TargetPath = Zielverzeichnis + "\" + objVerknüpfung.Dateiname
				objLnk.WorkingDirectory = Zielverzeichnis
				objLnk.Description = objVerknüpfung.Kommentar
				objLnk.Save()
			Catch ex As Exception
				Funktionen.Fehlermeldung("LNK " + objVerknüpfung.Name)
			End Try
		Next
	End Sub

	Private Sub Sperre(ByVal Gesperrt As Boolean)
		Me.txtZielverzeichnis.Enabled = Not Gesperrt
		Me.btnInstallieren.Enabled = Not Gesperrt
	End Sub

	''' <summary>
	''' Handed to Funktionen as its SetzeFortschritt delegate, which it calls through Invoke.
	''' </summary>
	Private Sub SetzeFortschritt(ByVal Minimum As Integer, ByVal Aktuell As Integer, ByVal Maximum As Integer)
		' The bounds are set before Value so that Value is checked against the new range;
		' ProgressBar throws when Value lies outside Minimum..Maximum.
		Me.prbFortschritt.Minimum = Minimum
		Me.prbFortschritt.Maximum = Maximum
		Me.prbFortschritt.Value = Aktuell
	End Sub
End Class
