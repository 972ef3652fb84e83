''' <summary>
''' Two option values: ShowFile is 1 and ShowPath is 2.
''' </summary>
Public Enum OpenFileStyle
	ShowFile = 1
	ShowPath = 2
End Enum
