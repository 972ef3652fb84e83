' Holds one user chosen in the network user browser dialog as five read-only strings: full name,
' user name, display name, domain and description. The values are fixed at construction and only
' exposed through getters. Instances are built by WinAPI.SelectNetworkUserNames from the strings
' the dialog returns for each selection.
Option Strict On
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Security.Permissions

Namespace UtilityCode
    Public Class NetworkUserInfo

        Private m_sFullName As String
        Private m_sUserName As String
        Private m_sDisplayName As String
        Private m_sDomainName As String
        Private m_sDescription As String

        ''' <summary>
        ''' Friend, so only code in this assembly can create instances; any argument may be Nothing
        ''' if the native pointer it came from was null.
        ''' </summary>
        Friend Sub New(ByVal sFullName As String, ByVal sUserName As String, ByVal sDisplayName As String, _
                       ByVal sDomainName As String, ByVal sDescription As String)
            m_sFullName = sFullName
            m_sUserName = sUserName
            m_sDisplayName = sDisplayName
            m_sDomainName = sDomainName
            m_sDescription = sDescription
        End Sub

        Public ReadOnly Property FullName() As String
            Get
                Return m_sFullName
            End Get
        End Property

        Public ReadOnly Property UserName() As String
            Get
                Return m_sUserName
            End Get
        End Property

        Public ReadOnly Property DisplayName() As String
            Get
                Return m_sDisplayName
            End Get
        End Property

        Public ReadOnly Property DomainName() As String
            Get
                Return m_sDomainName
            End Get
        End Property
        Public ReadOnly Property Description() As String
            Get
                Return m_sDescription
            End Get
        End Property
    End Class
End Namespace
