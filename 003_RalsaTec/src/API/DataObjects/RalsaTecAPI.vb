' Plain data holders for contact, profile, education, business, code-table and time-zone records,
' plus an attribute list keyed by attribute type. A Profile gathers an Address, optional
' organization or individual bios and an AttributeCollection of AttributeValue items. A
' BioIndividual owns an Education and a Business, and the Business owns its own Address. Some
' nested objects are created along with their parent and others stay Nothing until assigned, so
' callers must check the latter. AttributeCollection lookups by ID or by name are all overridable,
' so a derived collection supplies the actual search.
Imports System.Web
Imports System.Security.Cryptography
Imports System.Web.UI.WebControls

Namespace API.DataObjects
    Public Class Address
#Region "Constructor"
#End Region
        Public StreetAddress As String
        Public City As String
        Public StateProvince As String
        Public ZIP As String
        Public NZCity As String
        Public NZSuburb As String
        Public Country As String
        Public County As String
    End Class
    ''' <summary>
    ''' One attribute entry: the numeric type it belongs to and its value as text.
    ''' </summary>
    Public Class AttributeValue
        Public AttributeTypeId As Integer
        Public Value As String

#Region "Constructors"
        Public Sub New()
            ' Default Constructor
        End Sub
        ''' <summary>
        ''' Chains to the parameterless constructor first, so any setup added there also runs for
        ''' this overload.
        ''' </summary>
        Public Sub New(ByVal AttributeTypeId As Integer, ByVal Value As String)
            Me.New()
            Me.AttributeTypeId = AttributeTypeId
            Me.Value = Value
        End Sub
#End Region

        ''' <summary>
        ''' Returns the raw value, so displaying or concatenating an AttributeValue shows only its
        ''' text, without the type ID.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Class
    ''' <summary>
    ''' Describes an attribute type rather than a value: its name, ID, data type, record type,
    ''' linked code table and field, and whether several values may share the type.
    ''' GetAttributeMetaData returns this shape.
    ''' </summary>
    Public Class AttributeItem
        Public AttributeName As String
        Public AttributeTypeID As Integer
        Public DataType As RalsaTec.Interfaces.EFieldDataTypes
        Public AttribRecordType As RalsaTec.Interfaces.EAttributeRecordTypes
        Public CodeTableID As Integer
        Public FieldID As Integer
        Public FieldType As Integer
        Public AllowMultiple As Boolean

#Region "Constructors"
        Public Sub New()
            ' Default Constructor
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' As a List(Of AttributeValue), the collection does not force entries to be unique, so several
    ''' entries may carry the same AttributeTypeId. ComVisible(False) keeps it from being exposed to
    ''' COM.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Class AttributeCollection
        Inherits List(Of AttributeValue)

#Region "Constructors"
        Public Sub New()
            ' Default Constructor
        End Sub
#End Region

#Region "Helper functions for attributes by ID"
        ''' <summary>
        ''' Every helper here has an empty or constant base body. The setters do nothing, the
        ''' lookups return Nothing, ItemExists yields False and GetAttributeTypeIdFromName yields 0,
        ''' so working behaviour comes from a derived class that overrides them.
        ''' </summary>
        Public Overridable Sub SetValue(ByVal AttributeTypeId As Integer, ByVal Value As String)
        End Sub
        Public Overridable Sub SetValue(ByVal AttributeTypeName As String, ByVal Value As String)
        End Sub

        Public Overridable Sub SetValues(ByVal AttributeTypeId As Integer, ByVal Values() As String)
        End Sub
        Public Overridable Sub SetValues(ByVal AttributeTypeName As String, ByVal Values() As String)
        End Sub

        Public Overridable Function GetValues(ByVal AttributeTypeId As Integer) As String()
            Return Nothing
        End Function
        Public Overridable Function GetValues(ByVal AttributeTypeName As String) As String()
            Return Nothing
        End Function

        Public Overridable Function GetValue(ByVal AttributeTypeId As Integer) As String
            Return Nothing
        End Function
        Public Overridable Function GetValue(ByVal AttributeTypeName As String) As String
            Return Nothing
        End Function

        Public Overridable Function ItemExists(ByVal AttributeTypeId As Integer) As Boolean
            Return Nothing
        End Function
        Public Overridable Function ItemExists(ByVal AttributeTypeId As Integer, ByVal Value As String) As Boolean
            Return Nothing
        End Function

        Public Overridable Function GetAttributeMetaData(ByVal AttributeTypeId As Integer) As AttributeItem
            Return Nothing
        End Function
        Public Overridable Function GetAttributeMetaData(ByVal AttributeTypeName As String) As AttributeItem
            Return Nothing
        End Function

        Public Overridable Function GetAttributeTypeIdFromName(ByVal AttributeTypeName As String) As Integer
            Return Nothing
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Birthdate is kept as a string, so no date parsing or validation happens in this class.
    ''' </summary>
    Public Class BioIndividual
        Public FirstName As String
        Public LastName As String
        Public MiddleName As String
        Public MaidenName As String
        Public Nickname As String
        Public Birthdate As String
        Public Deceased As Boolean
        Public MaritalStatus As String
        Public Gender As String
        Public Title1 As String
        Public Title2 As String
        Public Suffix1 As String
        Public Suffix2 As String
        ''' <summary>
        ''' Both nested records are created with each BioIndividual, and Business in turn creates
        ''' its Address, so PrimaryBusiness.Address.City can be set right away on a new instance.
        ''' </summary>
        Public PrimaryEducation As New Education
        Public PrimaryBusiness As New Business
    End Class
    Public Class BioOrganization
        Public OrganizationName As String
        Public Target As String
        Public Income As String
        Public Industry As String
        Public EmployeeCount As String
        Public SubsidiaryCount As String
        Public Phone As String
    End Class
    Public Class Business
#Region "Constructor"
        Public Sub New()
            Me.Address = New Address
        End Sub
#End Region

        Public OrganizationName As String
        Public Address As Address
        Public Phone As String
        Public Industry As String
        Public Position As String
        Public Profession As String
    End Class
    Public Class CodeTableEntry
#Region "Constructor"
#End Region
        Public ID As Integer
        Public Sequence As Integer
        Public CodeTablesID As Integer
        Public LongDescription As String
        Public ShortDescription As String
        Public Active As Boolean
        Public IsSystemEntry As Boolean
        Public NumericValue As Single
        Public PhoneFormat As String
        Public PhoneTypeName As String
        Public PhoneType As RalsaTec.Interfaces.ePhoneType
    End Class
    Public Class Education
#Region "Constructor"
#End Region
        Public ClassOf As String
        Public DateEntered As String
        Public DateGraduated As String
        Public DateLeft As String
        Public FraternitySorority As String

        Public GPA As String
        Public KnownLastName As String
        Public SchoolName As String
        Public SchoolType As String
        Public Campus As String
        Public Degree As String
        Public Status As String
        Public Major As String
        Public Minor As String
        Public SubjectOfStudy As String
        Public Department As String
        Public Faculty As String
        Public ClassOfDegree As String
        Public RegistrationNumber As String
        ''' <summary>
        ''' Unlike the Address fields elsewhere, this is not initialized, so it is Nothing until a
        ''' caller assigns a collection.
        ''' </summary>
        Public Attributes As AttributeCollection

    End Class
    ''' <summary>
    ''' RecordType decides whether a profile is an individual or an organization. Organization and
    ''' Individual start as Nothing, while PreferredAddress is created up front.
    ''' </summary>
    Public Class Profile
#Region "Constructor"
#End Region
        Public Organization As BioOrganization
        Public Individual As BioIndividual

        Public RecordId As Integer
        Public REImportId As String

        Public RequestsNoEmail As Boolean
        Public PreferredAddress As New Address
        Public PreferredEmail As String
        Public HomePhone As String
        Public WebSite As String

        Public OtherPhone1 As String
        Public OtherPhone2 As String
        Public OtherPhone3 As String
        Public OtherPhone4 As String
        Public OtherPhone5 As String
        Public Attributes As AttributeCollection
        Public RecordType As String
        ''' <summary>
        ''' Any RecordType other than exactly "Individual", including an unset one, counts as an
        ''' organization. For example, "Organization" or Nothing gives True here and False from
        ''' IsIndividual, so the two properties never agree.
        ''' </summary>
        Public ReadOnly Property IsOrganization() As Boolean
            Get
                Return (RecordType <> "Individual")
            End Get
        End Property
        Public ReadOnly Property IsIndividual() As Boolean
            Get
                Return (RecordType = "Individual")
            End Get
        End Property
    End Class

    Public Class TimeZone
        Public ID As Integer
        Public Name As String
        Public DisplayName As String
        Public Region As String
    End Class

End Namespace
