''' <summary>
''' Shared helpers that run the installation steps for a form: ValidiereInstaller checks that every
''' packaged file exists and matches its stored hash and that no running instance blocks the update,
''' ErstelleZielverzeichnis builds the target folder, and DateienKopieren decrypts each packaged
''' file into it. Progress updates reach the form through the SetzeFortschritt delegate via Invoke,
''' which runs them on the form's thread. Problems while copying are reported through Fehlermeldung
''' with an identifier the user can quote.
''' </summary>
Public Class Funktionen
	Private Sub New()
	End Sub

	''' <summary>
	''' Shows a message and returns False on the first missing file, hash mismatch, confirmed abort
	''' or exception, and otherwise returns True. The progress maximum is twice the file count
	''' because each file advances it once when found and once when its hash matches, so 3 files
	''' give a maximum of 6.
	''' </summary>
	Public Shared Function ValidiereInstaller(ByVal Start As Start, ByVal Formular As frmInstallation, ByVal SetzeFortschritt As SetzeFortschritt) As Boolean
		Formular.Invoke(SetzeFortschritt, 0, 0, Start.Dateien.Count * 2)
		Dim intAktuelleDatei As Integer = 0
		Dim longGröße As Long = 0
		Try
			For Each Datei As Datei In Start.Dateien.ToArray
				If System.IO.File.Exists(Start.Ort + Datei.CodeName) = False Then
					System.Windows.Forms.MessageBox.Show("Das Installationspaket ist unvollständig. Versuchen Sie die Installation nach einigen Sekunden Wartezeit noch einmal. Sollte das Problem andauern, so stellen Sie sicher, dass Sie ein unbeschädigtes Installationspaket verwenden und wenden Sie sich gegebenenfalls an das VALVAVAN-Service-Team!", "Installationspaket unvollständig!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
					Return False
				End If
				' The fixed support files are checked again on every iteration, so a package
				' missing any of them fails before its first hash is computed.
				If System.IO.File.Exists(Start.Ort + "bininlib.dll") = False Or System.IO.File.Exists(Start.Ort + "WS_Uninstall.exe") = False Or System.IO.File.Exists(Start.Ort + "DEFAULT_STANDARD_User.dat") = False Or System.IO.File.Exists(Start.Ort + "DEFAULT_REVERSE_User.dat") = False Or System.IO.File.Exists(Start.Ort + "SHELLLNK.TLB") = False Then
					System.Windows.Forms.MessageBox.Show("Das Installationspaket ist unvollständig. Versuchen Sie die Installation nach einigen Sekunden Wartezeit noch einmal. Sollte das Problem andauern, so stellen Sie sicher, dass Sie ein unbeschädigtes Installationspaket verwenden und wenden Sie sich gegebenenfalls an das VALVAVAN-Service-Team!", "Installationspaket unvollständig!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
					Return False
				End If
				Dim infDatei As New System.IO.FileInfo(Start.Ort + Datei.CodeName)
				longGröße += infDatei.Length
				intAktuelleDatei += 1
				Formular.Invoke(SetzeFortschritt, 0, intAktuelleDatei, Start.Dateien.Count * 2)
				' The hash covers the packaged bytes before decryption, so damage is caught before
				' DateienKopieren tries to decrypt them.
				Dim fsStream As New System.IO.FileStream(Start.Ort + Datei.CodeName, System.IO.FileMode.Open)
				Dim abytHash() As Byte
				Dim sha512 As New System.Security.Cryptography.SHA512Managed
				abytHash = sha512.ComputeHash(fsStream)
				fsStream.Close()
				' Checked first so that the byte-by-byte loop below never indexes past the end of
				' the stored hash.
				If abytHash.Length <> Datei.Hash.Length Then
					System.Windows.Forms.MessageBox.Show("Das Installationsprogramm ist beschädigt. Versuchen Sie die Installation nach einigen Sekunden Wartezeit noch einmal. Sollte das Problem andauern, so stellen Sie sicher, dass Sie ein unbeschädigtes Installationspaket verwenden und wenden Sie sich gegebenenfalls an das VALVAVAN-Service-Team!", "Installationsprogramm beschädigt!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
					Return False
				End If
				For i As Integer = 0 To abytHash.Length - 1
					If abytHash(i) <> Datei.Hash(i) Then
						System.Windows.Forms.MessageBox.Show("Das Installationspaket ist beschädigt. Versuchen Sie die Installation nach einigen Sekunden Wartezeit noch einmal. Sollte das Problem andauern, so stellen Sie sicher, dass Sie ein von VALVAVAN selbst herausgegebenes Installationspaket verwenden, dieses beim Transport/Download o. ä. nicht beschädigt worden ist und wenden Sie sich gegebenenfalls an das VALVAVAN-Service-Team!", "Installationsprogramm beschädigt!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
						Return False
					End If
				Next
				intAktuelleDatei += 1
				Formular.Invoke(SetzeFortschritt, 0, intAktuelleDatei, Start.Dateien.Count * 2)
			Next
			' Loops while any process with this name is running: Retry checks again, Ignore
			' continues despite the running instance, and Abort asks for confirmation, returning
			' False only on Yes and otherwise asking again.
			While Process.GetProcessesByName("winstripe").Length <> 0
				Select Case System.Windows.Forms.MessageBox.Show("WinStripe wird auf diesen Rechner noch ausgeführt. Daher kann WinStripe zur Zeit nicht aktualisiert werden." + vbCrLf + _
																												"Bitte beenden Sie WinStripe und klicken Sie auf ""Wiederholen"", um die Installation fortzusetzen.", "Aktive WinStripe-Instanz gefunden...", System.Windows.Forms.MessageBoxButtons.AbortRetryIgnore, System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxDefaultButton.Button2)
					Case System.Windows.Forms.DialogResult.Ignore
						Exit While
					Case System.Windows.Forms.DialogResult.Abort
						If System.Windows.Forms.MessageBox.Show("Die Installation von WinStripe wurde noch nicht abgeschlossen." + vbCrLf + _
																"Wenn Sie das Programm jetzt beenden, wird WinStripe nicht auf Ihrem Computer installiert. Sie können die Installation natürlich jederzeit erneut starten. Möchten Sie die Installation jetzt abbrechen?", "Installation abbrechen", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
							Return False
						End If
				End Select
			End While
		Catch ex As Exception
			' Any exception, such as an unreadable file or a failed Invoke, ends validation with
			' this general message and False.
			System.Windows.Forms.MessageBox.Show("Während der Initialisierung des Installationsprogramms oder der Verifizierung seines Inhaltes ist ein schwerwiegender Fehler aufgetreten. Bitte stellen Sie sicher, dass Sie ein Original-Installationspaket von Beispiel-Softwarehaus verwenden und dass dieses Paket nicht manipuliert oder beschädigt worden ist." + vbCrLf + _
																						 "Im Zweifelsfall können Sie sich an das VALVAVAN-Service-Team wenden." + vbCrLf + vbCrLf + _
																						 "Installation abgebrochen!", "Initialisierung fehlgeschlagen!", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1)
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Walks the path one segment at a time and creates each missing level under the prefix built
	''' so far, so for C:\A\B it checks A under the drive root and then B under A. Returns False at
	''' the first level that cannot be created and leaves any levels already made in place. An
	''' existing path returns True without changes.
	''' </summary>
	Public Shared Function ErstelleZielverzeichnis(ByVal Verzeichnis As String) As Boolean
		Dim zerlegtesZielverzeichnis() As String = Split(Verzeichnis, "\")
		Dim strAktuellerPfad As String = zerlegtesZielverzeichnis(0) + "\"
		For i As Integer = 1 To zerlegtesZielverzeichnis.Length - 1
			If System.IO.Directory.Exists(strAktuellerPfad + "\" + zerlegtesZielverzeichnis(i)) = False Then
				Try
					System.IO.Directory.CreateDirectory(strAktuellerPfad + "\" + zerlegtesZielverzeichnis(i))
				Catch ex As Exception
					Return False
				End Try
			End If
			strAktuellerPfad = strAktuellerPfad + "\" + zerlegtesZielverzeichnis(i)
		Next
		Return True
	End Function

	''' <summary>
	''' Decrypts every packaged file from the installer folder into Zielverzeichnis under its
	''' relative name and advances progress once per file. A file that fails has its streams closed,
	''' is reported through Fehlermeldung as CP plus its code name without .dat, and is skipped. The
	''' loop then goes on, and the function returns True regardless.
	''' </summary>
	Public Shared Function DateienKopieren(ByVal Zielverzeichnis As String, ByVal Start As Start, ByVal Formular As frmInstallation, ByVal SetzeFortschritt As SetzeFortschritt) As Boolean
		Formular.Invoke(SetzeFortschritt, 0, 0, Start.Dateien.Count)
		Dim intAktuelleDatei As Integer = 0
		For Each Dateiinformation As Datei In Start.Dateien.ToArray
			Dim ausgangsDatei As System.IO.FileStream = Nothing
			Dim zieldatei As System.IO.FileStream = Nothing
			Try
				ausgangsDatei = New System.IO.FileStream(Start.Ort + Dateiinformation.CodeName, System.IO.FileMode.Open)
				Dim Entschlüsselung As New System.Security.Cryptography.RijndaelManaged
				Entschlüsselung.Key = Dateiinformation.Schlüssel
				Entschlüsselung.IV = Dateiinformation.IV
				Dim Entschlüsselungsstrom As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(ausgangsDatei, Entschlüsselung.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Read)
				' A name that contains a backslash is a relative path, and its folders must exist
				' before the target stream is created.
				If Dateiinformation.Name.IndexOf("\"c) <> -1 Then
					ErzeugeUnterverzeichnis(Dateiinformation.Name, Zielverzeichnis)
				End If
				' Clearing the attributes first lets FileMode.Create overwrite an existing file
				' that is read-only or hidden.
				If System.IO.File.Exists(Zielverzeichnis + "\" + Dateiinformation.Name) = True Then _
 System.IO.File.SetAttributes(Zielverzeichnis + "\" + Dateiinformation.Name, System.IO.FileAttributes.Normal)
				zieldatei = New System.IO.FileStream(Zielverzeichnis + "\" + Dateiinformation.Name, System.IO.FileMode.Create)
				Dim ByteDaten(50) As Byte
				Dim EndeErreicht As Boolean = False
				Dim geleseneBytes As Integer
				' Copies in chunks of 50 bytes and treats a read that returns fewer than 50 bytes
				' as the end of the decrypted data.
				While EndeErreicht = False
					geleseneBytes = Entschlüsselungsstrom.Read(ByteDaten, 0, 50)
					zieldatei.Write(ByteDaten, 0, geleseneBytes)
					If geleseneBytes <> 50 Then EndeErreicht = True
				End While
				Entschlüsselungsstrom.Close()
				ausgangsDatei.Close()
				zieldatei.Flush()
				zieldatei.Close()
				intAktuelleDatei += 1
				Formular.Invoke(SetzeFortschritt, 0, intAktuelleDatei, Start.Dateien.Count)
			Catch ex As Exception
				If ausgangsDatei IsNot Nothing Then ausgangsDatei.Close()
				If zieldatei IsNot Nothing Then zieldatei.Close()
				Fehlermeldung("CP " + Dateiinformation.CodeName.Replace(".dat", ""))
			End Try
		Next
		Return True
	End Function

	''' <summary>
	''' Creates each folder of the relative name below strZielVerzeichnis and skips the last
	''' segment, which is the file name, so a\b\x.dll creates a and then a\b. A failure is reported
	''' as GENUVZ with the segment, and the loop still goes on to the next level.
	''' </summary>
	Public Shared Sub ErzeugeUnterverzeichnis(ByVal strDateiname As String, ByVal strZielVerzeichnis As String)

		Dim PfadUnterverzeichnis() As String = Split(strDateiname, "\")
		For i As Integer = 0 To PfadUnterverzeichnis.Length - 2
			If System.IO.Directory.Exists(strZielVerzeichnis + "\" + PfadUnterverzeichnis(i)) = False Then
				Try
					System.IO.Directory.CreateDirectory(strZielVerzeichnis + "\" + PfadUnterverzeichnis(i))
				Catch ex As Exception
					Fehlermeldung("GENUVZ """ + PfadUnterverzeichnis(i) + """")
				End Try
			End If
			strZielVerzeichnis = strZielVerzeichnis + "\" + PfadUnterverzeichnis(i)
		Next
	End Sub

	''' <summary>
	''' Shows a non-fatal warning that ends with Kennung as the identifier to quote, and does not
	''' stop the caller.
	''' </summary>
	Public Shared Sub Fehlermeldung(ByVal Kennung As String)
		System.Windows.Forms.MessageBox.Show("Während der Installation ist ein Fehler aufgetreten. Möglicherweise funktioniert Ihre WinStripe-Installation nicht richtig. Wenn das der Fall ist, wenden Sie sich bitte an das VALVAVAN-Service-Team unter Angabe der Fehlerkennung:" + vbCrLf + vbCrLf + Kennung, "Fehler während der Installation", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning, System.Windows.Forms.MessageBoxDefaultButton.Button1)
	End Sub

	''' <summary>
	''' Signature of the form's progress setter; callers pass it to Invoke with the minimum, current
	''' and maximum values.
	''' </summary>
	Public Delegate Sub SetzeFortschritt(ByVal Minimum As Integer, ByVal Aktuell As Integer, ByVal Maximum As Integer)
End Class
