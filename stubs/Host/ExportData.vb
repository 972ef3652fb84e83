' Stand-in for the host program's COM API, namespace Eltelix.PIA.RE7.ExportData: export
' definitions. An export (EXPORT) has a tree of the host's data nodes to take fields from and a
' root group of output groups (EXPORT_GROUPS), each with its fields (EXPORT_FIELDS: data store,
' field number) and filters (EXPORT_FILTERS); Save writes them all.
Imports Eltelix.PIA.RE7.BBInterfaces
Imports HostStandIn

Namespace Eltelix.PIA.RE7.ExportData

    Public Class CExport
        Inherits DataObject

        Public ReadOnly Property Group As New CExportGroup(Nothing, 0)

        Public Sub New()
            MyBase.New("EXPORT", GetType(EEXPORTFields))
        End Sub

        ''' <summary>The host's data nodes: constituent, gifts, addressee/salutation, addresses,
        ''' phones, aliases, business and spouse.</summary>
        Public ReadOnly Property RootNode As CExportTreeNode
            Get
                Return New CExportTreeNode(0,
                    New CExportTreeNode(ExportNodeAlias.ExportNode_Individuals),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_Gifts),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_AddrSal),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_AllAddresses, New CExportTreeNode(ExportNodeAlias.ExportNode_Preferred)),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_Phones),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_Aliases),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_Business, New CExportTreeNode(ExportNodeAlias.ExportNode_ParentInfo)),
                    New CExportTreeNode(ExportNodeAlias.ExportNode_Spouse, New CExportTreeNode(ExportNodeAlias.ExportNode_SpouseView)))
            End Get
        End Property

        Public Overrides Sub Save()
            Values("DATE_ADDED") = Now
            MyBase.Save()
            Group.Save(RowID, 0)
        End Sub
    End Class

    Public Class CExportTreeNode
        Public ReadOnly Property [Alias] As ExportNodeAlias
        Public ReadOnly Property Nodes As New List(Of CExportTreeNode)
        Public ReadOnly Property Leaves As New CExportLeaves

        Friend Sub New([alias] As ExportNodeAlias, ParamArray children() As CExportTreeNode)
            Me.Alias = [alias]
            Nodes.AddRange(children)
        End Sub
    End Class

    Public Class CExportLeaves
        ''' <summary>The field of a data store: (store, field) or (store, kind, field).</summary>
        Public Function FindLeaf(dataStore As UIsToDataStoresDC, field As Integer, Optional fieldId As Integer = 0) As CExportLeaf
            Return New CExportLeaf With {.DataStore = dataStore, .FieldNumber = If(fieldId <> 0, fieldId, field), .Kind = If(fieldId <> 0, field, 0)}
        End Function
    End Class

    Public Class CExportLeaf
        Public Property DataStore As UIsToDataStoresDC
        Public Property FieldNumber As Integer
        Public Property Kind As Integer
    End Class

    ''' <summary>An output group. Adding a field to the export's root group opens a new group for
    ''' it; adding to any other group puts the field in that group.</summary>
    Public Class CExportGroup
        Implements IBBExportGroup

        Private ReadOnly _parent As CExportGroup
        Private ReadOnly _dataStore As Integer
        Private ReadOnly _groups As New List(Of CExportGroup)
        Private ReadOnly _fields As New List(Of CGroupField)
        Private ReadOnly _filters As New Dictionary(Of ExportFilterTypes, Collection)

        Friend Sub New(parent As CExportGroup, dataStore As Integer)
            _parent = parent
            _dataStore = dataStore
        End Sub

        Public Function AddField(leaf As Object) As CGroupField Implements IBBExportGroup.AddField
            Dim l = CType(leaf, CExportLeaf)
            If _parent Is Nothing Then
                Dim g As New CExportGroup(Me, l.DataStore)
                _groups.Add(g)
                Return g.AddField(leaf)
            End If
            Dim f As New CGroupField(Me, l)
            _fields.Add(f)
            Return f
        End Function

        Public Property NumberToExport As Integer Implements IBBExportGroup.NumberToExport

        Public ReadOnly Property FilterCollections(filterType As ExportFilterTypes) As Collection Implements IBBExportGroup.FilterCollections
            Get
                If Not _filters.ContainsKey(filterType) Then _filters(filterType) = New Collection
                Return _filters(filterType)
            End Get
        End Property

        Friend Sub Save(exportId As Integer, sequence As Integer)
            Dim id = 0
            If _parent IsNot Nothing Then
                id = CInt(Host.Db.Scalar("SELECT COALESCE(MAX(ID), 0) + 1 FROM EXPORT_GROUPS"))
                Host.Db.Execute("INSERT INTO EXPORT_GROUPS (ID, EXPORT_ID, SEQUENCE, DATASTORE, NUMBER_TO_EXPORT) VALUES (@p0, @p1, @p2, @p3, @p4)", id, exportId, sequence, _dataStore, NumberToExport)
                For i = 0 To _fields.Count - 1
                    With _fields(i)
                        Host.Db.Execute("INSERT INTO EXPORT_FIELDS (GROUP_ID, SEQUENCE, DATASTORE, FIELD_NUMBER, KIND, ADDRSAL_FORMAT, NAME_IF_PRESENT) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                                        id, i + 1, .Leaf.DataStore, .Leaf.FieldNumber, .Leaf.Kind, .FormatOptions.AddrSalIndFormat, .FormatOptions.IndividualNameIfPresent)
                    End With
                Next
                For Each kv In _filters
                    For Each v In kv.Value
                        Host.Db.Execute("INSERT INTO EXPORT_FILTERS (GROUP_ID, FILTER_TYPE, VALUE) VALUES (@p0, @p1, @p2)", id, kv.Key, CStr(v))
                    Next
                Next
            End If
            For i = 0 To _groups.Count - 1
                _groups(i).Save(exportId, i + 1)
            Next
        End Sub
    End Class

    Public Class CGroupField
        Public ReadOnly Property ParentGroup As IBBExportGroup
        Friend ReadOnly Property Leaf As CExportLeaf
        Public ReadOnly Property FormatOptions As New CFormatOptions

        Friend Sub New(parent As IBBExportGroup, leaf As CExportLeaf)
            ParentGroup = parent
            Me.Leaf = leaf
        End Sub
    End Class

    Public Class CFormatOptions
        Public Property AddrSalIndFormat As AddrSalForInd
        Public Property IndividualNameIfPresent As IndividualAddrSalToUse
    End Class

    Public Enum EEXPORTFields
        ID = 1
        EXP_NAME = 2
        EXP_TYPE = 3
        EXP_SHORTNAME = 4
        DATE_ADDED = 5
    End Enum

    Public Enum ExportTypes
        TYPE_GROUP_LEVEL = 1
    End Enum

    Public Enum ERecordType
        CONSTITUENT_INFORMATION = 1
    End Enum

    Public Enum ExportNodeAlias
        ExportNode_Individuals = 1
        ExportNode_Gifts = 2
        ExportNode_AddrSal = 3
        ExportNode_AllAddresses = 4
        ExportNode_Preferred = 5
        ExportNode_Phones = 6
        ExportNode_Aliases = 7
        ExportNode_Business = 8
        ExportNode_ParentInfo = 9
        ExportNode_Spouse = 10
        ExportNode_SpouseView = 11
    End Enum

    Public Enum UIsToDataStoresDC
        UIDATASTORE_IDS_CLASSICVIEW = 1
        UIDATASTORE_GIFT_CLASSICVIEW = 2
        UIDATASTORE_ADDRESS_FULLADDRESS = 3
        UIDATASTORE_PHONE_ALLPHONESREPEAT = 4
        UIDATASTORE_WEBALIAS_WEBALIAS = 5
        UIDATASTORE_BUSREL_BUSINESSDIRECT = 6
    End Enum

    Public Enum ExportFilterTypes
        EXPORTFILTER_PHONE_PHONETYPE = 1
    End Enum

    Public Enum AddrSalLeaves
        INDIVIDUAL_ADDRSAL = 1
    End Enum

    Public Enum AddrSalForInd
        INDIVIDUALS_NAME = 1
    End Enum

    Public Enum IndividualAddrSalToUse
        DISPLAY_NAME = 1
        ADDRESS_NAME = 2
    End Enum
End Namespace
