''' <summary>
''' The setup's dialog, created and shown by Start.MAIN.
''' </summary>
Public Class frmInstallation
	Inherits System.Windows.Forms.Form

	Private objStart As Start

	Public Sub New(ByVal Start As Start)
		Me.objStart = Start
	End Sub
End Class
