Imports System.Text.RegularExpressions
Imports System.Text



Public Class RegularExpressions

	Public Const UriSchemePart As String = "[Hh][Tt][Tt][Pp][Ss]?://"
	''' <summary>
	''' Dots may only separate runs of allowed characters, so a local part cannot start or end with
	''' a dot or contain "..".
	''' </summary>
	Public Const LocalPart As String = "[A-Za-z0-9\-_'`!#$%&*+/=?^{|}~]+(\.[A-Za-z0-9\-_'`!#$%&*+/=?^{|}~]+)*"
	Public Const DomainToken As String = "[A-Za-z0-9][A-Za-z0-9\-]*"
	Public Const TLDToken As String = "[A-Za-z]{2,6}"
	''' <summary>
	''' At least one dot is required before the 2–6 letter top-level label: "mail.example.com"
	''' matches, "localhost" does not.
	''' </summary>
	Public Const DomainPart As String = DomainToken & "(\." & DomainToken & ")*\." & TLDToken
	Public Const PathPart As String = "(/[0-9a-zA-Z\.\-_!~* ()]+)*"
	Public Const PortPart As String = "(:[0-9]+)?"

	Public Const RegEx_EmailAddress As String = "^" & LocalPart & "@" & DomainPart & "$"
	''' <summary>
	''' Unanchored and wrapped in a group, so it can find addresses inside longer text.
	''' </summary>
	Public Const RegEx_EmailAddress_NoBOLEOL As String = "(" & LocalPart & "@" & DomainPart & ")"
	''' <summary>
	''' Commas separate the addresses and spaces are not allowed; ValidEmailList strips spaces
	''' before matching.
	''' </summary>
	Public Const RegEx_EmailAddressList As String = "^(" + LocalPart + "@" + DomainPart + "){1}(,(" + LocalPart + "@" + DomainPart + "))*$"
	Public Const RegEx_EmailAddressWithSpace As String = "^[ ]*" + LocalPart + "@" + DomainPart + "[ ]*$"
	Public Const RegEx_IPNoBOLEOL As String = "((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])"
	Public Const RegEx_IP As String = "^" + RegEx_IPNoBOLEOL + "$"
	Public Const RegEx_Domain As String = "^" + DomainPart + "$"
	Public Const RegEx_URL As String = UriSchemePart + "([\w-]+\.)+[\w-]+(/[\w- ./?%&=~#]*)?"
	Public Const RegEx_URIDirectoryPath As String = "^" + UriSchemePart + DomainPart + PortPart + PathPart + "/$"
	Public Const RegEx_URIRequestPath As String = "^" + UriSchemePart + DomainPart + PortPart + PathPart + "$"

	Public Const RegEx_Integer As String = "^\d+$"
	Public Const RegEx_IPList As String = "^((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9]){1}(;((25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9])\.){3}(25[0-5]|2[0-4][0-9]|1[0-9][0-9]|[1-9][0-9]|[0-9]))*$"
	''' <summary>
	''' The IP alternative is tried before the domain alternative.
	''' </summary>
	Public Const RegEx_DomainOrIPWithOptionalPort As String = "(((" + RegEx_IPNoBOLEOL + ")|(" + DomainPart + "))(:\d+)*)"
	Public Const RegEx_DomainOrIPWithOptionalPortList As String = "^" + RegEx_DomainOrIPWithOptionalPort + "{1}(;" + RegEx_DomainOrIPWithOptionalPort + ")*$"

	''' <summary>
	''' The opening and closing bracket are each optional.
	''' </summary>
	Public Const RegEx_GUID As String = "^([\{\(]){0,1}[0-9a-fA-F]{8}\-[0-9a-fA-F]{4}\-[0-9a-fA-F]{4}\-[0-9a-fA-F]{4}\-[0-9a-fA-F]{12}([\}\)]){0,1}$"

	''' <summary>
	''' The lazy quantifier removes each tag separately, and (.|\n) lets a tag span line breaks:
	''' "&lt;b&gt;Hi&lt;/b&gt;" becomes "Hi".
	''' </summary>
	Public Const REGEX_HTML As String = "<(.|\n)*?>"
	''' <summary>
	''' Requires 8–95 characters, an uppercase letter, a lowercase letter, and either a digit or a
	''' non-word character; the first character cannot be "." or a newline.
	''' </summary>
	Public Const RegEx_ComplexPassword As String = "(?=^.{8,95}$)((?=.*\d)|(?=.*\W+))(?![.\n])(?=.*[A-Z])(?=.*[a-z]).*$"
	''' <summary>
	''' Matches literal or percent-encoded angle brackets around a tag name, e.g. "%3Cscript%3E".
	''' </summary>
	Public Const RegEx_XSS As String = "((\%3C)|<)((\%2F)|\/)*[a-z0-9\%]+((\%3E)|>)"
	Public Const HTMLHEXColor As String = "([A-Fa-f0-9]{3}|[A-Fa-f0-9]{6})"
	Public Const RegEx_HTMLHEXColorNoHash As String = "^" + HTMLHEXColor + "$"
	Public Const RegEx_HTMLHEXColor As String = "^#" + HTMLHEXColor + "$"
	Public Const RegEx_PhoneUS As String = "((\(\d{3}\) ?)|(\d{3}-)|(\d{3}/))?\d{3}-\d{4}"
	''' <summary>
	''' Accepts the US form or any run of digits, spaces, "+", "(", ")" and "-", optionally followed
	''' by an extension such as "x12" or "ext. 12".
	''' </summary>
	Public Const RegEx_Phone As String = "(^" & RegEx_PhoneUS & "|^[0-9 \+\)\(\-]+)((([xX]|[eE][xX][tT])\.?\s*(\d+))*)$"



	''' <summary>
	''' Len returns 0 for Nothing, so an empty or Nothing argument returns False without reaching
	''' the regex.
	''' </summary>
	Public Shared Function ValidEmail(ByVal email As String) As Boolean
		Dim bIsValid As Boolean = False

		If Len(email) > 0 AndAlso Regex.IsMatch(email, RegEx_EmailAddress) Then bIsValid = True

		Return bIsValid
	End Function

	Public Shared Function ValidEmailList(ByVal email As String) As Boolean
		Dim bIsValid As Boolean = False

		email = email.Replace(" ", "")

		If Len(email) > 0 AndAlso Regex.IsMatch(email, RegEx_EmailAddressList) Then bIsValid = True

		Return bIsValid
	End Function

	Public Shared Function ValidIPList(ByVal ipList As String) As Boolean
		Dim bIsValid As Boolean = False

		If Len(ipList) > 0 AndAlso Regex.IsMatch(ipList, RegEx_IPList) Then bIsValid = True

		Return bIsValid
	End Function

	Public Shared Function ValidDomainOrIPWithOptionalPortList(ByVal ipList As String) As Boolean
		Dim bIsValid As Boolean = False

		If Len(ipList) > 0 AndAlso Regex.IsMatch(ipList, RegEx_DomainOrIPWithOptionalPortList) Then bIsValid = True

		Return bIsValid
	End Function

	Public Shared Function ValidURL(ByVal sURL As String) As Boolean
		Return Regex.IsMatch(sURL, RegEx_URL)
	End Function

	Public Shared Function ValidIP(ByVal sIP As String) As Boolean
		Return Regex.IsMatch(sIP, RegEx_IP)
	End Function

	Public Shared Function ValidDomain(ByVal sDomain As String) As Boolean
		Return Regex.IsMatch(sDomain, RegEx_Domain)
	End Function

	Public Shared Function ValidGUID(ByVal sGUID As String) As Boolean
		Return Regex.IsMatch(sGUID, RegEx_GUID)
	End Function

	Public Shared Function StripHTMLTags(ByVal htmlString As String) As String
		Dim pattern As String = REGEX_HTML

		' A new Regex is built on every call.
		Dim reg As New Regex(pattern)
		Dim stripped As String

		stripped = reg.Replace(htmlString, "")

		Return stripped
	End Function

	Public Shared Function IsComplex(ByVal sText As String) As Boolean
		Return Regex.IsMatch(sText, RegEx_ComplexPassword)
	End Function

	''' <summary>
	''' The leading "#" is required: "#fff" and "#1a2b3c" pass, "fff" does not.
	''' </summary>
	Public Shared Function ValidHTMLHEXColor(ByVal hexColor As String) As Boolean
		Return Regex.IsMatch(hexColor, RegEx_HTMLHEXColor)
	End Function

	Public Shared Function ValidPhone(ByVal phone As String) As Boolean
		Dim bIsValid As Boolean = False

		If Len(phone) > 0 AndAlso Regex.IsMatch(phone, RegEx_Phone) Then bIsValid = True

		Return bIsValid
	End Function

	''' <summary>
	''' Drops every non-digit character: "(123) 456-7890" becomes "1234567890".
	''' </summary>
	Public Shared Function ExtractDigitsOnly(ByVal input As String) As String
		Return Regex.Replace(input, "[^\d]", "")
	End Function

End Class
