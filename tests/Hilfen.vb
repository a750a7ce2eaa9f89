<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs the setup as Start.MAIN does, from a fresh copy of stubs/paket as the current folder, and
''' answers its message boxes from the test's thread.
''' </summary>
Public Module Hilfen
	Public Function NeuesPaket() As String
		Dim strOrdner As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
		System.IO.Directory.CreateDirectory(strOrdner)
		For Each strDatei As String In System.IO.Directory.GetFiles(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "paket"))
			System.IO.File.Copy(strDatei, System.IO.Path.Combine(strOrdner, System.IO.Path.GetFileName(strDatei)))
		Next
		System.Environment.CurrentDirectory = strOrdner
		Return strOrdner
	End Function

	''' <summary>
	''' Runs Aufruf on an STA thread, as a Windows Forms program's main thread, and returns the new
	''' dialog once its button can be clicked (PerformClick does nothing before that).
	''' </summary>
	Public Function Starte(ByVal Aufruf As System.Threading.ThreadStart) As frmInstallation
		Dim objAlte() As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToArray
		Dim thrDialog As New System.Threading.Thread(Aufruf)
		thrDialog.SetApartmentState(System.Threading.ApartmentState.STA)
		thrDialog.Start()
		Return CType(WarteAufFenster(Function(objFenster) TypeOf objFenster Is frmInstallation AndAlso objAlte.Contains(objFenster) = False AndAlso Knopf(CType(objFenster, frmInstallation)).CanSelect), frmInstallation)
	End Function

	Public Function ZeigeDialog(ByVal objStart As Start) As frmInstallation
		Return Starte(Sub() Call New frmInstallation(objStart).ShowDialog())
	End Function

	''' <summary>
	''' Enters the target folder and clicks "Installieren".
	''' </summary>
	Public Sub Installiere(ByVal objFormular As frmInstallation, ByVal strZiel As String)
		objFormular.Invoke(Sub()
							   Feld(objFormular).Text = strZiel
							   Knopf(objFormular).PerformClick()
						   End Sub)
	End Sub

	Public Function Feld(ByVal objFormular As frmInstallation) As System.Windows.Forms.TextBox
		Return objFormular.Controls.OfType(Of System.Windows.Forms.TextBox).First
	End Function

	Public Function Knopf(ByVal objFormular As frmInstallation) As System.Windows.Forms.Button
		Return objFormular.Controls.OfType(Of System.Windows.Forms.Button).First
	End Function

	Public Function WarteAufFenster(ByVal Bedingung As Func(Of System.Windows.Forms.Form, Boolean)) As System.Windows.Forms.Form
		Dim datEnde As Date = Now.AddSeconds(30)
		While Now < datEnde
			Try
				For Each objFenster As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToArray
					If objFenster.Visible AndAlso Bedingung(objFenster) Then Return objFenster
				Next
			Catch ex As InvalidOperationException
			End Try
			System.Threading.Thread.Sleep(50)
		End While
		Throw New TimeoutException()
	End Function

	Public Function WarteBisGeschlossen(ByVal objFenster As System.Windows.Forms.Form) As Boolean
		Dim datEnde As Date = Now.AddSeconds(30)
		While Now < datEnde
			If objFenster.IsDisposed OrElse objFenster.Visible = False Then Return True
			System.Threading.Thread.Sleep(50)
		End While
		Return False
	End Function

	''' <summary>
	''' Waits for the message box with this caption, answers it and returns its text.
	''' </summary>
	Public Function Antworte(ByVal strTitel As String, Optional ByVal Antwort As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK) As String
		Dim objBox As System.Windows.Forms.Form = WarteAufFenster(Function(objFenster) objFenster.Text = strTitel AndAlso objFenster.GetType.Name = "MessageBoxForm")
		Dim strText As String = Meldungstext(objBox)
		objBox.Invoke(Sub() objBox.DialogResult = Antwort)
		WarteBisGeschlossen(objBox)
		Return strText
	End Function

	''' <summary>
	''' Answers the run's warnings up to its completion message and returns their texts.
	''' </summary>
	Public Function SchließeAb() As List(Of String)
		Dim lstWarnungen As New List(Of String)
		While True
			Dim strTitel As String = WarteAufFenster(Function(objFenster) objFenster.GetType.Name = "MessageBoxForm" AndAlso (objFenster.Text = "Fehler während der Installation" Or objFenster.Text = "Installation abgeschlossen")).Text
			Dim strText As String = Antworte(strTitel)
			If strTitel = "Installation abgeschlossen" Then Return lstWarnungen
			lstWarnungen.Add(strText)
		End While
		Return lstWarnungen
	End Function

	Private Function Meldungstext(ByVal objFenster As System.Windows.Forms.Form) As String
		Dim objFeld As System.Reflection.FieldInfo = objFenster.GetType.GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
		If objFeld Is Nothing Then Return ""
		Return CStr(objFeld.GetValue(objFenster))
	End Function
End Module
