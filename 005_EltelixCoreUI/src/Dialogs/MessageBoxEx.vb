Namespace Dialogs

	''' <summary>
	''' Sequential values, not bits; only one direction applies to a search.
	''' </summary>
	Public Enum EFindFieldDirection
		SearchUp = 0 '- searches up the list until it finds it or reaches the top 
		SeachDown = 1 '- searches down the list until it finds it or reaches the bottom 
		SearchAll = 2 '- searches the entire list until it finds it or reaches the bottom of the list 
	End Enum

	''' <summary>
	''' Only one option applies; matching rules differ in case handling as noted.
	''' </summary>
	Public Enum EFindFieldOptions
		AnyPartOfField = 0 '- the text to find is searched for in any part of the field 
		WholeField = 1 '- the text to find represents the whole field, and to match it the entire field must be matched including case 
		StartOfField = 2 '- the beginning of the field must match (case insensitive) to the text tofind
	End Enum

End Namespace
