''' <summary>
''' Places where a shortcut described by Verknüpfung can be created.
''' </summary>
Public Enum Ort
	Desktop
	Startmenü_Einzel
	Startmenü_Ordner
End Enum
