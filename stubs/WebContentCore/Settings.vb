' Stand-in for the web platform's settings type "Eltelix.Web.Content.Core.Settings,
' Eltelix.Web.Content.Core", which 003's SharedUtilities loads by name to build its CustomService
' client. The site sets these values at start-up; SharedUtilities reads them by reflection.
Namespace Eltelix.Web.Content.Core
    Public Class Settings
        Public Shared Property CustomServiceURL As String
        Public Shared Property CustomServiceDBNumber As Integer
        Public Shared Property CustomServiceUser As String
        Public Shared Property CustomServicePassword As String
        Public Shared Property EEDBNumber As Integer
    End Class
End Namespace
