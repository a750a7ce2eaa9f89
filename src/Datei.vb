''' <summary>
''' Immutable record for one packaged file: the name it is stored under beside the installer, its
''' relative target name, the expected SHA-512 hash, and the Rijndael key and IV used to decrypt it
''' during copying.
''' </summary>
Public Class Datei
	Private strCodeName As String
	Private strName As String
	''' <summary>
	''' Compared byte by byte with the SHA-512 of the stored, still encrypted file in
	''' ValidiereInstaller.
	''' </summary>
	Private abytHash As Byte()
	Private abytSchlüssel As Byte()
	Private abytIV As Byte()

	Public Sub New(ByVal CodeName As String, ByVal Name As String, ByVal Hash As Byte(), ByVal Schlüssel As Byte(), ByVal IV As Byte())
		Me.strCodeName = CodeName
		Me.strName = Name
		Me.abytHash = Hash
		Me.abytSchlüssel = Schlüssel
		Me.abytIV = IV
	End Sub

	Public ReadOnly Property Name() As String
		Get
			Return Me.strName
		End Get
	End Property

	Public ReadOnly Property CodeName() As String
		Get
			Return Me.strCodeName
		End Get
	End Property

	Public ReadOnly Property Hash() As Byte()
		Get
			Return Me.abytHash
		End Get
	End Property

	Public ReadOnly Property Schlüssel() As Byte()
		Get
			Return Me.abytSchlüssel
		End Get
	End Property

	Public ReadOnly Property IV() As Byte()
		Get
			Return Me.abytIV
		End Get
	End Property
End Class
