''' <summary>
''' Immutable description of one shortcut: its display name, the target file name, where it is
''' placed, and an optional comment. Only the constructor sets these values, and the comment
''' defaults to an empty string.
''' </summary>
Public Class Verknüpfung
	Private strName As String
	Private strDateiname As String
	Private strKommentar As String
	Private enOrt As Ort
	Private bytOption As Byte

	Public Sub New(ByVal Name As String, ByVal Dateiname As String, ByVal Ort As Ort, Optional ByVal Kommentar As String = "")
		Me.strName = Name
		Me.strDateiname = Dateiname
		Me.enOrt = Ort
		Me.strKommentar = Kommentar
	End Sub

	Public ReadOnly Property Name() As String
		Get
			Return Me.strName
		End Get
	End Property

	Public ReadOnly Property Dateiname() As String
		Get
			Return Me.strDateiname
		End Get
	End Property

	Public ReadOnly Property Ort() As Ort
		Get
			Return Me.enOrt
		End Get
	End Property

	Public ReadOnly Property Kommentar() As String
		Get
			Return Me.strKommentar
		End Get
	End Property
End Class
