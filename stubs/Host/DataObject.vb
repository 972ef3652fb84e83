' Stand-in for the host's data objects: the common part of every record the host API hands out.
' Each object is one row of one host table (stubs/Host/HostSchema.sql); Fields(n) reads and
' writes the column named by the first name of n in the object's field enum (a "PREFIX_fld_"
' part of that name is left out; True is kept as -1, as the host does). Save writes the columns
' the table has.
Imports Eltelix.PIA.RE7.BBInterfaces

Namespace HostStandIn
    Public MustInherit Class DataObject
        Implements IBBDataObject, IBBMetaField, IBBTopObject, IBBFieldDefer

        Private Shared ReadOnly _columnNames As New Dictionary(Of Type, Dictionary(Of Integer, String))
        Private Shared ReadOnly _tableColumns As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)

        Protected ReadOnly Table As String
        Protected Friend ReadOnly KeyColumn As String
        Private ReadOnly _fieldsEnum As Type
        Protected ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Protected Context As IBBSessionContext
        Private _dirty As Boolean

        Protected Sub New(table As String, fieldsEnum As Type, Optional keyColumn As String = "ID")
            Me.Table = table
            Me.KeyColumn = keyColumn
            _fieldsEnum = fieldsEnum
        End Sub

        Public Overridable Sub Init(sc As IBBSessionContext) Implements IBBTopObject.Init
            Context = sc
        End Sub

        Public Overridable Sub CloseDown() Implements IBBDataObject.CloseDown, IBBTopObject.CloseDown
            Context = Nothing
        End Sub

        Public ReadOnly Property Initialized As Boolean Implements IBBDataObject.Initialized
            Get
                Return Context IsNot Nothing
            End Get
        End Property

        Public Property ReadOnlyMode As Boolean

        Public Property Dirty As Boolean Implements IBBDataObject.Dirty
            Get
                Return _dirty OrElse ChildrenChanged()
            End Get
            Set(value As Boolean)
                _dirty = value
            End Set
        End Property

        ''' <summary>Whether a child row was added or changed (the host counts that as a change of its parent).</summary>
        Protected Overridable Function ChildrenChanged() As Boolean
            Return False
        End Function

        Protected Shared Function AnyChanged(ParamArray lists() As IEnumerable) As Boolean
            Return lists.Any(Function(l) l IsNot Nothing AndAlso l.Cast(Of DataObject)().Any(Function(o) o.Dirty OrElse o.RowID <= 0))
        End Function

        ''' <summary>The row's ID (0 while the object is not saved).</summary>
        Public ReadOnly Property RowID As Integer
            Get
                Dim v = GetValue(KeyColumn)
                Return If(v Is Nothing, 0, CInt(v))
            End Get
        End Property

        Public Overridable Sub Load(id As Integer, Optional readOnlyMode As Boolean = False)
            Dim t = Host.Db.Query("SELECT * FROM " & Table & " WHERE " & KeyColumn & " = @p0", id)
            If t.Rows.Count = 0 Then Throw New ArgumentException(Table & " has no row " & id)
            LoadRow(t.Rows(0))
            Me.ReadOnlyMode = readOnlyMode
        End Sub

        Friend Overridable Sub LoadRow(row As DataRow)
            Values.Clear()
            For Each c As DataColumn In row.Table.Columns
                Values(c.ColumnName) = If(IsDBNull(row(c)), Nothing, row(c))
            Next
            _dirty = False
        End Sub

        ''' <summary>Inserts the row (with the ID set beforehand, or the next free one) or updates it.</summary>
        Public Overridable Sub Save()
            If ReadOnlyMode Then Throw New InvalidOperationException(Table & " " & RowID & " was loaded read-only.")
            Dim cols = Columns(Table)
            Dim names = Values.Keys.Where(Function(k) cols.Contains(k) AndAlso Not k.Equals(KeyColumn, StringComparison.OrdinalIgnoreCase)).ToList()
            Dim args = names.Select(Function(k) Values(k)).ToList()
            Dim exists = RowID > 0 AndAlso CInt(Host.Db.Scalar("SELECT COUNT(*) FROM " & Table & " WHERE " & KeyColumn & " = @p0", RowID)) > 0
            If exists Then
                If names.Count > 0 Then
                    args.Add(RowID)
                    Host.Db.Execute("UPDATE " & Table & " SET " & String.Join(", ", names.Select(Function(k, i) k & " = @p" & i)) &
                                    " WHERE " & KeyColumn & " = @p" & names.Count, args.ToArray())
                End If
            Else
                If RowID <= 0 Then Values(KeyColumn) = CInt(Host.Db.Scalar("SELECT COALESCE(MAX(" & KeyColumn & "), 0) + 1 FROM " & Table))
                names.Insert(0, KeyColumn)
                args.Insert(0, RowID)
                Host.Db.Execute("INSERT INTO " & Table & " (" & String.Join(", ", names) & ") VALUES (" &
                                String.Join(", ", names.Select(Function(k, i) "@p" & i)) & ")", args.ToArray())
            End If
            _dirty = False
        End Sub

        Public Overridable Sub Delete()
            If RowID > 0 Then Host.Db.Execute("DELETE FROM " & Table & " WHERE " & KeyColumn & " = @p0", RowID)
            Values.Remove(KeyColumn)
        End Sub

        Default Public Property Fields(field As Integer) As Object Implements IBBDataObject.Fields
            Get
                Return GetField(ColumnOf(field))
            End Get
            Set(value As Object)
                If TypeOf value Is Boolean Then value = If(CBool(value), -1, 0)
                SetField(ColumnOf(field), value)
                _dirty = True
            End Set
        End Property

        Protected Overridable Function GetField(column As String) As Object
            Return GetValue(column)
        End Function

        Protected Overridable Sub SetField(column As String, value As Object)
            Values(column) = value
        End Sub

        Friend ReadOnly Property TableName As String
            Get
                Return Table
            End Get
        End Property

        ''' <summary>A column's raw value, whether or not the field enum names it.</summary>
        Friend Property ValuesOf(column As String) As Object
            Get
                Return GetValue(column)
            End Get
            Set(value As Object)
                Values(column) = value
            End Set
        End Property

        Protected Function GetValue(column As String) As Object
            Dim v As Object = Nothing
            Values.TryGetValue(column, v)
            Return v
        End Function

        ''' <summary>The column a field number names in this object's field enum (a field the enum
        ''' does not name is kept with the object only, as FIELD_n).</summary>
        Protected Function ColumnOf(field As Integer) As String
            Dim names As Dictionary(Of Integer, String) = Nothing
            SyncLock _columnNames
                If Not _columnNames.TryGetValue(_fieldsEnum, names) Then
                    names = New Dictionary(Of Integer, String)
                    For Each f In _fieldsEnum.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
                        Dim n = CInt(f.GetValue(Nothing))
                        If Not names.ContainsKey(n) Then
                            Dim i = f.Name.IndexOf("_fld_", StringComparison.OrdinalIgnoreCase)
                            names(n) = If(i >= 0, f.Name.Substring(i + 5), f.Name)
                        End If
                    Next
                    _columnNames(_fieldsEnum) = names
                End If
            End SyncLock
            Dim name As String = Nothing
            Return If(names.TryGetValue(field, name), name, "FIELD_" & field)
        End Function

        ''' <summary>The columns of a host table.</summary>
        Friend Shared Function Columns(table As String) As HashSet(Of String)
            SyncLock _tableColumns
                Dim cols As HashSet(Of String) = Nothing
                If Not _tableColumns.TryGetValue(table, cols) Then
                    cols = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                    For Each c As DataColumn In Host.Db.Query("SELECT * FROM " & table & " WHERE 1 = 0").Columns
                        cols.Add(c.ColumnName)
                    Next
                    _tableColumns(table) = cols
                End If
                Return cols
            End SyncLock
        End Function

#Region "Meta data"
        Public ReadOnly Property MetaField As IBBMetaField Implements IBBDataObject.MetaField
            Get
                Return Me
            End Get
        End Property

        ''' <summary>The field's caption: its column name in words ("FIRST_NAME" gives "First name").</summary>
        Public ReadOnly Property DisplayText(field As Integer) As String Implements IBBMetaField.DisplayText
            Get
                Dim s = ColumnOf(field).Replace("_", " ").ToLowerInvariant()
                Return Char.ToUpperInvariant(s(0)) & s.Substring(1)
            End Get
        End Property

        Public ReadOnly Property MaxFieldLength(field As Integer) As Integer Implements IBBMetaField.MaxFieldLength
            Get
                Return FieldLength(ColumnOf(field))
            End Get
        End Property

        Public ReadOnly Property TableNumber(field As Integer) As Integer Implements IBBMetaField.TableNumber
            Get
                Return CodeTableOf(ColumnOf(field))
            End Get
        End Property

        ''' <summary>User-defined lookups are not kept by the stand-in: fields use their code table.</summary>
        Public ReadOnly Property UserLookup(field As Integer) As Boolean Implements IBBMetaField.UserLookup
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property UserTableNumber(field As Integer) As Integer Implements IBBMetaField.UserTableNumber
            Get
                Return 0
            End Get
        End Property

        ''' <summary>The code table whose entries a column holds (0 for free text).</summary>
        Protected Overridable Function CodeTableOf(column As String) As Integer
            Return 0
        End Function

        Protected Overridable Function FieldLength(column As String) As Integer
            Return 100
        End Function
#End Region

        ''' <summary>Every field is read with the row, so nothing is deferred.</summary>
        Public Sub DeferFields() Implements IBBFieldDefer.DeferFields
        End Sub

        Public Sub RequestException(field As Integer) Implements IBBFieldDefer.RequestException
        End Sub
    End Class

    ''' <summary>The child rows of a parent object (the rows whose ParentColumn holds its ID).</summary>
    Public Class DataObjectList(Of T As {DataObject, New})
        Implements IEnumerable

        Protected ReadOnly Items As New List(Of T)
        Private ReadOnly _deleted As New List(Of T)
        Protected Context As IBBSessionContext
        Protected ReadOnly ParentColumn As String
        Protected ParentID As Integer

        Public Sub New(parentColumn As String)
            Me.ParentColumn = parentColumn
        End Sub

        Friend Sub LoadFor(sc As IBBSessionContext, parentId As Integer, Optional orderBy As String = Nothing)
            Context = sc
            Me.ParentID = parentId
            Items.Clear()
            If parentId <= 0 Then Return
            Dim probe As New T
            For Each r As DataRow In Host.Db.Query("SELECT * FROM " & probe.TableName & " WHERE " & ParentColumn & " = @p0 ORDER BY " & If(orderBy, probe.KeyColumn), parentId).Rows
                Dim o As New T
                o.Init(sc)
                o.LoadRow(r)
                Items.Add(o)
            Next
        End Sub

        Public Overridable Function Add() As T
            Dim o As New T
            o.Init(Context)
            Items.Add(o)
            Return o
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        ''' <summary>1-based, as in the host's collections.</summary>
        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return Items(index - 1)
            End Get
        End Property

        ''' <summary>The child whose ID is key.</summary>
        Default Public ReadOnly Property Item(key As String) As T
            Get
                Return Items.FirstOrDefault(Function(o) o.RowID = CInt(key))
            End Get
        End Property

        Public Function IsMember(id As Integer) As Boolean
            Return Items.Any(Function(o) o.RowID = id)
        End Function

        Public ReadOnly Property MetaField As IBBMetaField
            Get
                Return New T().MetaField
            End Get
        End Property

        Public Sub Remove(index As Integer)
            _deleted.Add(Items(index - 1))
            Items.RemoveAt(index - 1)
        End Sub

        ''' <summary>Saves every child under the parent's (possibly new) ID and deletes the removed ones.</summary>
        Friend Overridable Sub SaveFor(parentId As Integer)
            Me.ParentID = parentId
            For Each o In _deleted
                o.Delete()
            Next
            _deleted.Clear()
            For Each o In Items
                o.ValuesOf(ParentColumn) = parentId
                o.Save()
            Next
        End Sub

        Public Sub CloseDown()
            For Each o In Items
                o.CloseDown()
            Next
            Context = Nothing
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    ''' <summary>An attribute of a record (a row of one of the ...ATTRIBUTES tables).</summary>
    Public MustInherit Class CAttributeBase
        Inherits DataObject
        Implements IBBAttribute

        Protected Sub New(table As String)
            MyBase.New(table, GetType(EattributeFields), "ATTRIBUTESID")
        End Sub

        ''' <summary>The data type of the attribute's type (ATTRIBUTETYPES.TYPEOFDATA).</summary>
        Public ReadOnly Property AttributeDataType As bbAttributeTypes Implements IBBAttribute.AttributeDataType
            Get
                Return New Eltelix.PIA.RE7.RELibB.CAttributeTypeServer().GetAttributeDataType(CInt(If(GetValue("ATTRIBUTETYPESID"), 0)))
            End Get
        End Property

        Public ReadOnly Property MustBeUnique As Boolean Implements IBBAttribute.MustBeUnique
            Get
                Return New Eltelix.PIA.RE7.RELibB.CAttributeTypeServer().AttributeMustBeUnique(CInt(If(GetValue("ATTRIBUTETYPESID"), 0)))
            End Get
        End Property
    End Class

    ''' <summary>The attributes of one record (PARENTID).</summary>
    Public Class CAttributeList(Of T As {CAttributeBase, New})
        Inherits DataObjectList(Of T)
        Implements IBBAttributesAPI

        Public Sub New()
            MyBase.New("PARENTID")
        End Sub

        Private Function AddAttribute() As IBBAttribute Implements IBBAttributesAPI.Add
            Return Add()
        End Function

        Private ReadOnly Property AttributeCount As Integer Implements IBBAttributes.Count
            Get
                Return Count
            End Get
        End Property

        Public Overloads Sub Remove(attribute As IBBAttribute) Implements IBBAttributesAPI.Remove
            Remove(Items.IndexOf(CType(attribute, T)) + 1)
        End Sub

        Private Function GetAttributeEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
