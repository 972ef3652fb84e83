' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.DefaultsData7: default sets
' (FIELD_DEFAULT_SETS) and their field values (FIELD_DEFAULTS: SET_ID, FIELD_NUMBER, VALUE),
' which the server writes into a new record.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.DefaultsData7

    Public Class CFieldDefaultSet
        Inherits DataObject

        Public Sub New()
            MyBase.New("FIELD_DEFAULT_SETS", GetType(EFieldDefaultSetsFields))
        End Sub
    End Class

    Public Class CFieldDefaultSetClass
        Inherits CFieldDefaultSet
    End Class

    ''' <summary>The default sets of one kind (individual or organization).</summary>
    Public Class CFieldDefaultSets
        Inherits DataObjectList(Of CFieldDefaultSet)

        Public Sub New()
            MyBase.New("SET_TYPE")
        End Sub

        Public Sub Init(sc As IBBSessionContext, setType As EBBFieldDefaultSetTypes)
            LoadFor(sc, setType, "NAME")
        End Sub
    End Class

    Public Class CFieldDefaultSetsClass
        Inherits CFieldDefaultSets
    End Class

    Public Class CFieldDefaultServerClass
        Public Sub Init(sc As IBBSessionContext)
        End Sub

        Public Sub CloseDown()
        End Sub

        ''' <summary>Writes the set's field values into the object; a set that is gone is an error.</summary>
        Public Sub LoadDataObjectWithDefaults(dataObject As IBBDataObject, setId As Integer, Optional overwrite As Boolean = False)
            If CInt(Host.Db.Scalar("SELECT COUNT(*) FROM FIELD_DEFAULT_SETS WHERE ID = @p0", setId)) = 0 Then Throw New ArgumentException("There is no default set " & setId)
            For Each r As DataRow In Host.Db.Query("SELECT FIELD_NUMBER, VALUE FROM FIELD_DEFAULTS WHERE SET_ID = @p0", setId).Rows
                If overwrite OrElse String.IsNullOrEmpty(CStr(dataObject.Fields(CInt(r(0))))) Then dataObject.Fields(CInt(r(0))) = r(1)
            Next
        End Sub
    End Class

    Public Enum EFieldDefaultSetsFields
        ID = 1
        cFieldDefaultSetsID = 1
        NAME = 2
        cFieldDefaultSetsName = 2
        SET_TYPE = 3
        cFieldDefaultSetsType = 3
    End Enum

    Public Enum EBBFieldDefaultSetTypes
        Constituent = 1
        Organization = 2
    End Enum
End Namespace
