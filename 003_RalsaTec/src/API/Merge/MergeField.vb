Namespace API.Merge

    Public Class MergeField
        '**************************************************************************************************************************
        '
        '  Purpose:        This class represents a merge field.  It contains the field and
        '                  identifier.
        '
        '  Parameters:	
        '                  ParentId = The identifier used to group fields.  This is used
        '                             to group multiple fields, such as address items
        '                             into a set.
        '                  Id = An id used to replace the correct field.  This gets populated
        '                       in a dictionary.  The fieldId allows you, the programmer, 
        '                       to use it as the key so you can easily get fields by name
        '                       instead of searching every time for the name of the field.
        '                       This is about a 1000x faster.
        '                  Name = The text that displays in the list as available fields
        '                         for email merge.
        '
        '**************************************************************************************************************************
#Region "Constructors"
        ''' <summary>
        ''' StripSpanTags is declared ByRef but only read here, so a literal or a variable can be
        ''' passed and neither changes. HtmlEncode defaults to True unless a caller passes False.
        ''' </summary>
        Public Sub New(ByVal FieldId As Integer, ByVal Name As String, Optional ByVal ParentId As Integer = 0, Optional ByVal ToolTip As String = "", Optional ByRef StripSpanTags As Boolean = False, Optional ByVal HtmlEncode As Boolean = True)

            Id = FieldId
            Me.ParentId = ParentId
            Me.Name = Name
            Me.ToolTip = ToolTip
            Me.StripSpanTags = StripSpanTags
            Me.HtmlEncode = HtmlEncode

        End Sub
#End Region
        'Data
        Public Id As Integer          ' This matches the item in the database
        Public ParentId As Integer
        Public Name As String
        Public StripSpanTags As Boolean
        Public HtmlEncode As Boolean
        ''' <summary>
        ''' The constructor always overwrites this initializer, so an explicit Nothing argument
        ''' leaves ToolTip as Nothing.
        ''' </summary>
        Public ToolTip As String = ""

    End Class


    Public Class MergeFields
        '**************************************************************************************************************************
        '
        '  Purpose:        This class represents a folder for in a list of fields.
        '
        '**************************************************************************************************************************
        Public Name As String
        ''' <summary>
        ''' Keyed by MergeField.Id for direct lookup; calling Add with an Id already present throws
        ''' ArgumentException.
        ''' </summary>
        Public Fields As New Dictionary(Of Integer, MergeField)
    End Class

    ''' <summary>
    ''' Implementations return the text for one merge field id. The e-mail send methods and
    ''' PaymentArgs take an instance to override the site defaults.
    ''' </summary>
    Public MustInherit Class MergeData
        MustOverride Function GetDataForField(ByVal fieldId As Integer) As String
    End Class

End Namespace
