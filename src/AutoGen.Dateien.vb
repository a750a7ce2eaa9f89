''' <summary>
''' Generated part of AutoGen: the packaged files, one Datei per file of the package with its
''' SHA-512, key and IV.
''' </summary>
Partial Public Class AutoGen
	''' <summary>
	''' Builds a new list on every call, one Datei per packaged file in package order. Each entry
	''' takes the packed file's name, the path it unpacks to below the target folder, a 64-byte
	''' SHA-512, a 32-byte key and a 16-byte IV.
	''' </summary>
	Public Shared Function HoleListe() As List(Of Datei)
		Dim L As New List(Of Datei)
		L.Add(New Datei("1.dat", "winstripe.exe", New Byte() {&H40, &H39, &HAA, &H9E, &H0F, &HC5, &HB9, &H6B, &HCC, &H0A, &H94, &H55, &HB1, &H3B, &H27, &H33, &HDB, &H2F, &H6F, &H3D, &HD0, &H8E, &H7A, &H73, &H69, &HAF, &H57, &HE2, &HE7, &HD0, &HB3, &H13, &HDF, &H61, &HA2, &H75, &HBD, &H25, &H6F, &H28, &HE8, &HB5, &HB1, &HC1, &H0C, &H5E, &H58, &H22, &H03, &H57, &H70, &HFF, &HB6, &H74, &HC6, &H74, &H20, &HF1, &H11, &H69, &H2E, &H12, &HDD, &H8D}, _
			New Byte() {&H15, &H8E, &HE7, &HA4, &HC5, &H12, &HE1, &H48, &H2A, &HD5, &HC4, &HA4, &HBB, &H9E, &HBD, &H4F, &H17, &H1B, &HB2, &H8B, &HEB, &HAE, &H5E, &H81, &H71, &HD9, &H9F, &H5A, &H24, &HC1, &H12, &H6D}, _
			New Byte() {&HE3, &HB4, &H46, &H5F, &H85, &H3D, &H94, &HDB, &HAC, &HA8, &HBC, &H65, &H57, &H03, &H72, &HE1}))
		' A Name with a backslash puts the file in a subfolder of the target, here
		' Daten\liesmich.txt.
		L.Add(New Datei("2.dat", "Daten\liesmich.txt", New Byte() {&HE9, &H36, &HDA, &H76, &H2F, &HA3, &H45, &H5C, &H9E, &H53, &HFA, &H0E, &H58, &H90, &H58, &HBC, &HC4, &H9C, &H37, &H9B, &HB9, &H61, &H66, &HBA, &H0B, &HA4, &H52, &H68, &H79, &HDF, &H8B, &H13, &H9B, &HEE, &H78, &H36, &H6A, &HC3, &HD0, &H56, &H76, &HC7, &H6D, &H21, &H0E, &H10, &HDB, &H6C, &HDF, &H54, &HA9, &H3C, &H98, &H67, &HC9, &H81, &H3A, &HD2, &H64, &HD1, &H64, &HB2, &H2C, &HAB}, _
			New Byte() {&HD2, &H1D, &H9F, &H91, &HF8, &H5C, &H13, &HEB, &H0F, &HFD, &H46, &H95, &HBF, &H87, &HF1, &HDC, &H87, &H9F, &HD5, &H70, &H13, &H1C, &HE3, &HB3, &H60, &H2E, &H22, &H49, &HAF, &H66, &HE9, &HB4}, _
			New Byte() {&H40, &HD5, &HC9, &H69, &H39, &H8F, &H65, &HB0, &H37, &H1B, &HA8, &HFD, &H1A, &H7C, &H9E, &H56}))
		' The caller owns the returned list and may change it without affecting later calls.
		Return L
	End Function
End Class
