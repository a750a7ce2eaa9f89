''' <summary>
''' Runs Start.MAIN on an STA thread and checks that msiexec.log appears in the package folder only
''' once the dialog has closed. The log must hold one line: a quiet /x call with the product code.
''' </summary>
Public Class StartTests
	<Xunit.Fact()> _
	Public Sub MAIN_ZeigtDialogUndEntferntDanachDieAlteInstallation()
		Dim strLog As String = System.IO.Path.Combine(NeuesPaket(), "msiexec.log")
		Dim objFormular As frmInstallation = Starte(AddressOf Start.MAIN)
		Xunit.Assert.False(System.IO.File.Exists(strLog))
		objFormular.Invoke(Sub() objFormular.Close())
		Dim datEnde As Date = Now.AddSeconds(30)
		While System.IO.File.Exists(strLog) = False And Now < datEnde
			System.Threading.Thread.Sleep(50)
		End While
		System.Threading.Thread.Sleep(200)
		Xunit.Assert.Equal({"/quiet /x {091CA659-8A02-4C2E-8476-22D1A4E172D3}"}, System.IO.File.ReadAllLines(strLog))
	End Sub
End Class
