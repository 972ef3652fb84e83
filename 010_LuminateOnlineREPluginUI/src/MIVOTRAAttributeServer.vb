' Gathers one transaction's attributes from three sources and lines them up by type: the updated
' and pre-update LO.Data.AttributeData arrays and an RE IBBAttributesAPI collection. The
' constructor first takes the data type of every incoming attribute from the type server. It then
' records the sorted set of type IDs that have a description, and builds one record per distinct
' type/value/comments key that pairs the updated attribute with its pre-update and RE
' counterparts. AttributeCollection and AttributeTypesInTransaction turn these tables into arrays
' on first read and cache them. The query methods select one source through
' EAttributeCollectionType and search it by type ID.
#Region " Imports "

Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.RELibB
Imports Eltelix.WebServices.Adapter.RE
Imports Eltelix.WebServices.Adapter.Common

#End Region


''' <summary>
''' The pairing records are fixed when the object is built, while the query methods read the stored
''' arrays and the RE collection again on each call.
''' </summary>
<CLSCompliant(False)> _
Public Class MIVOTRAAttributeServer
    Implements IDisposable

    ''' <summary>
    ''' Updated attributes whose AttributeDataType has been overwritten from moATS in the
    ''' constructor.
    ''' </summary>
    Private mMIVOTRAAttributes As LO.Data.AttributeData()
    ''' <summary>
    ''' Pre-update attributes, with data types overwritten the same way. Nothing or empty means no
    ''' match can be found for any record.
    ''' </summary>
    Private mMIVOTRAAttributesPreUpdate As LO.Data.AttributeData()
    ''' <summary>
    ''' RE attributes, searched by their ATTRIBUTE_TYPE_ID field; the reference is kept as passed.
    ''' </summary>
    Private mREAttributes As IBBAttributesAPI
    ''' <summary>
    ''' Supplies the data type, the description and the must-be-unique rule for each attribute type
    ''' ID.
    ''' </summary>
    Private moATS As CAttributeTypeServer
    ''' <summary>
    ''' Records keyed by BuildKey; for duplicate keys only the first record built is kept.
    ''' </summary>
    Private mHTAttributesByOther As Hashtable

    ''' <summary>
    ''' Cache filled by AttributeCollection on first read.
    ''' </summary>
    Private mAttributeRecords As AttributeServerRecord()
    ''' <summary>
    ''' Maps type ID to itself for updated attributes whose type has a non-empty description. It
    ''' stays Nothing when there are no updated attributes.
    ''' </summary>
    Private mSLAttributeTypes As SortedList
    ''' <summary>
    ''' Cache filled by AttributeTypesInTransaction on first read.
    ''' </summary>
    Private mAttributeTypesInTransaction() As Integer

#Region " Public methods and properties "

    Public ReadOnly Property AttributeCollection() As AttributeServerRecord()
        Get
            ' BuildAttributeRecords returns Nothing when no record was built, so in that case the
            ' check runs again on each later read.
            If mAttributeRecords Is Nothing Then
                mAttributeRecords = BuildAttributeRecords()
            End If
            Return mAttributeRecords
        End Get
    End Property

    ''' <summary>
    ''' Order matters: both arrays get their data types before the type list and records are built,
    ''' because record matching compares AttributeDataType.
    ''' </summary>
    Public Sub New(ByVal oATS As CAttributeTypeServer, ByVal oMIVOTRAAttributes As LO.Data.AttributeData(), ByVal oMIVOTRAAttributesPreUpdate As LO.Data.AttributeData(), ByRef oRE7Attributes As IBBAttributesAPI)
        moATS = oATS
        mMIVOTRAAttributes = FixAttributeDataTypes(oMIVOTRAAttributes)
        mMIVOTRAAttributesPreUpdate = FixAttributeDataTypes(oMIVOTRAAttributesPreUpdate)
        mREAttributes = oRE7Attributes
        mHTAttributesByOther = New Hashtable
        BuildAttributeTypesInTransaction()
        BuildAttributeServer()
    End Sub

    ''' <summary>
    ''' Sets each element's AttributeDataType from moATS and returns the same array reference;
    ''' Nothing or an empty array is returned unchanged.
    ''' </summary>
    Private Function FixAttributeDataTypes(ByVal o As LO.Data.AttributeData()) As LO.Data.AttributeData()
        Dim ibbAttDataType As Integer
        Dim bIsContact As Boolean
        If (Not o Is Nothing) AndAlso (o.Length > 0) Then
            For Each oMIVOTRAAttribute As LO.Data.AttributeData In o
                ibbAttDataType = CInt(moATS.GetAttributeDataType(oMIVOTRAAttribute.AttributeTypeID, bIsContact))
                oMIVOTRAAttribute.AttributeDataType = ibbAttDataType
            Next
        End If
        Return o
    End Function

    ''' <summary>
    ''' Types without a description are skipped, the same filter BuildAttributeServer uses. Example:
    ''' updated type IDs 12, 5, 12 give the keys 5 and 12, in that order.
    ''' </summary>
    Private Sub BuildAttributeTypesInTransaction()
        Dim sAttributeType As String
        If (Not mMIVOTRAAttributes Is Nothing) AndAlso (mMIVOTRAAttributes.Length > 0) Then
            mSLAttributeTypes = New SortedList
            For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributes
                sAttributeType = moATS.GetAttributeTypeDescription(oMIVOTRAAttribute.AttributeTypeID)
                If Len(sAttributeType) > 0 Then
                    If Not mSLAttributeTypes.ContainsKey(oMIVOTRAAttribute.AttributeTypeID) Then
                        mSLAttributeTypes.Add(oMIVOTRAAttribute.AttributeTypeID, oMIVOTRAAttribute.AttributeTypeID)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the first attribute of the type, or Nothing if there is none. MIVOTRA collections
    ''' yield LO.Data.AttributeData and REAttributes yields IBBAttribute.
    ''' </summary>
    Public Function GetAttributeForGrid(ByVal iAttributeTypeID As Integer, _
        ByVal e As EAttributeCollectionType) As Object 'Type depends on attribute data type as well as what collection.
        ' Stays Nothing when the source is empty, no attribute has the type, or e is not one of
        ' the three enum values.
        GetAttributeForGrid = Nothing
        Select Case e
            Case EAttributeCollectionType.MIVOTRAOriginalData
                If (Not mMIVOTRAAttributesPreUpdate Is Nothing) AndAlso (mMIVOTRAAttributesPreUpdate.Length > 0) Then
                    For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributesPreUpdate
                        If oMIVOTRAAttribute.AttributeTypeID = iAttributeTypeID Then
                            GetAttributeForGrid = oMIVOTRAAttribute
                            Exit For
                        End If
                    Next
                End If
            Case EAttributeCollectionType.MIVOTRAUpdatedData
                If (Not mMIVOTRAAttributes Is Nothing) AndAlso (mMIVOTRAAttributes.Length > 0) Then
                    For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributes
                        If oMIVOTRAAttribute.AttributeTypeID = iAttributeTypeID Then
                            GetAttributeForGrid = oMIVOTRAAttribute
                            Exit For
                        End If
                    Next
                End If
            Case EAttributeCollectionType.REAttributes
                If (Not mREAttributes Is Nothing) AndAlso (mREAttributes.Count > 0) Then
                    For Each oREAttribute As IBBAttribute In mREAttributes
                        If oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_TYPE_ID) = iAttributeTypeID Then
                            GetAttributeForGrid = oREAttribute
                            Exit For
                        End If
                    Next
                End If
        End Select
    End Function
    ''' <summary>
    ''' Keeps the first attribute for each distinct value, and the result is ordered by value
    ''' through the SortedList. MIVOTRA items with empty values are skipped, but RE items with a
    ''' Nothing value are kept under "". The result is Nothing, not an empty array, when nothing
    ''' matches.
    ''' </summary>
    Public Function AttributesByTypesID(ByVal iAttributeTypeID As Integer, _
        ByVal e As EAttributeCollectionType) As Object()
        ' Keys are the value strings, so the result comes out in the list's string key order, and
        ' the first attribute seen for a value wins. Example: values "b", "a", "b" give the first
        ' "a" item, then the first "b" item.
        Dim sa As New SortedList
        Dim aoResult As Object() = Nothing
        Dim sAttValue As String
        Dim iCount As Integer
        Select Case e
            Case EAttributeCollectionType.MIVOTRAOriginalData
                If (Not mMIVOTRAAttributesPreUpdate Is Nothing) AndAlso (mMIVOTRAAttributesPreUpdate.Length > 0) Then
                    For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributesPreUpdate
                        If oMIVOTRAAttribute.AttributeTypeID = iAttributeTypeID _
                            AndAlso Len(oMIVOTRAAttribute.Value) > 0 Then
                            If Not sa.ContainsKey(oMIVOTRAAttribute.Value) Then
                                sa.Add(oMIVOTRAAttribute.Value, oMIVOTRAAttribute)
                            End If
                        End If
                    Next
                End If
            Case EAttributeCollectionType.MIVOTRAUpdatedData
                If (Not mMIVOTRAAttributes Is Nothing) AndAlso (mMIVOTRAAttributes.Length > 0) Then
                    For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributes
                        If oMIVOTRAAttribute.AttributeTypeID = iAttributeTypeID _
                            AndAlso Len(oMIVOTRAAttribute.Value) > 0 Then
                            If Not sa.ContainsKey(oMIVOTRAAttribute.Value) Then
                                sa.Add(oMIVOTRAAttribute.Value, oMIVOTRAAttribute)
                            End If
                        End If
                    Next
                End If
            Case EAttributeCollectionType.REAttributes
                If (Not mREAttributes Is Nothing) AndAlso (mREAttributes.Count > 0) Then
                    For Each oREAttribute As IBBAttribute In mREAttributes
                        If oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_TYPE_ID) = iAttributeTypeID Then
                            ' A Nothing value is stored under "" because a SortedList rejects a
                            ' Nothing key.
                            If oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE) Is Nothing Then
                                sAttValue = String.Empty
                            Else
                                sAttValue = CStr(oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE))
                            End If
                            If Not sa.ContainsKey(sAttValue) Then
                                sa.Add(sAttValue, oREAttribute)
                            End If
                        End If
                    Next
                End If
        End Select
        iCount = 0
        ' With no match the result stays Nothing rather than an empty array, so callers must test
        ' for Nothing.
        If sa.Count > 0 Then
            aoResult = New Object(sa.Count - 1) {}
            Dim oEntry As DictionaryEntry
            For Each oEntry In sa
                aoResult(iCount) = oEntry.Value
                iCount = iCount + 1
            Next
        End If
        Return aoResult
    End Function
    Public ReadOnly Property AttributeTypesInTransaction() As Integer()
        Get
            ' Built once from the sorted list, so the IDs come out ascending. Example: keys 5 and
            ' 12 give {5, 12}. Returns Nothing when no typed attributes were found.
            If mAttributeTypesInTransaction Is Nothing AndAlso (Not mSLAttributeTypes Is Nothing) AndAlso (mSLAttributeTypes.Count > 0) Then
                Dim iCount As Integer = 0
                Dim aiTypes(mSLAttributeTypes.Count - 1) As Integer
                Dim oEntry As DictionaryEntry
                For Each oEntry In mSLAttributeTypes
                    aiTypes(iCount) = CInt(oEntry.Value)
                    iCount = iCount + 1
                Next
                mAttributeTypesInTransaction = aiTypes
            End If
            Return mAttributeTypesInTransaction
        End Get
    End Property

    ''' <summary>
    ''' Joins the distinct trimmed values of one type with "; ". Example: updated values " a", "a "
    ''' and "b" give "a; b". It returns "" when nothing matches or e is not handled.
    ''' </summary>
    Public Function BuildAttributeString(ByVal iAttributeTypeID As Integer, _
        ByVal e As MIVOTRAAttributeServer.EAttributeCollectionType) As String
        Dim sa As New List(Of String)
        Select Case e
            Case EAttributeCollectionType.MIVOTRAOriginalData
                If (Not mMIVOTRAAttributesPreUpdate Is Nothing) AndAlso (mMIVOTRAAttributesPreUpdate.Length > 0) Then
                    For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributesPreUpdate
                        If oMIVOTRAAttribute.AttributeTypeID = iAttributeTypeID _
                            AndAlso Len(oMIVOTRAAttribute.Value) > 0 Then
                            ' The duplicate test uses the trimmed value, so values that differ
                            ' only in outer spaces appear once.
                            If Not sa.Contains(Trim(oMIVOTRAAttribute.Value)) Then
                                sa.Add(Trim(oMIVOTRAAttribute.Value))
                            End If
                        End If
                    Next
                End If
            Case EAttributeCollectionType.MIVOTRAUpdatedData
                If (Not mMIVOTRAAttributes Is Nothing) AndAlso (mMIVOTRAAttributes.Length > 0) Then
                    For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributes
                        If oMIVOTRAAttribute.AttributeTypeID = iAttributeTypeID _
                            AndAlso Len(oMIVOTRAAttribute.Value) > 0 Then
                            If Not sa.Contains(Trim(oMIVOTRAAttribute.Value)) Then
                                sa.Add(Trim(oMIVOTRAAttribute.Value))
                            End If
                        End If
                    Next
                End If
            Case EAttributeCollectionType.REAttributes
                If (Not mREAttributes Is Nothing) AndAlso (mREAttributes.Count > 0) Then
                    For Each oREAttribute As IBBAttribute In mREAttributes
                        If oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_TYPE_ID) = iAttributeTypeID _
                            AndAlso Len(oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE)) > 0 Then
                            ' This first test compares the raw trimmed text. For numbers the
                            ' formatted text is tested again below, so "5" and "5.0" both become a
                            ' single "5.00".
                            If Not sa.Contains(Trim(CStr(oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE)))) Then
                                ' RE number values are shown with two decimals, so "5" becomes
                                ' "5.00". The parse uses the current culture, and text that
                                ' does not parse is added trimmed.
                                If oREAttribute.AttributeDataType = bbAttributeTypes.NUMBER Then
                                    Dim sNumOrigString As Object = oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE)
                                    Dim dNum As Double
                                    If System.Double.TryParse(CStr(sNumOrigString), dNum) Then
                                        If Not sa.Contains(dNum.ToString("0.00")) Then
                                            sa.Add(dNum.ToString("0.00"))
                                        End If
                                    ElseIf Not sa.Contains(Trim(CStr(sNumOrigString))) Then
                                        sa.Add(Trim(CStr(sNumOrigString)))
                                    End If
                                Else
                                    ' The non-number branch needs no second test because the check
                                    ' above already used this same trimmed text.
                                    sa.Add(Trim(CStr(oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE))))
                                End If

                            End If
                        End If
                    Next
                End If
        End Select
        ' An empty list joins to "", so callers get an empty string rather than Nothing.
        BuildAttributeString = String.Join("; ", sa)
    End Function
    ''Checks for whether the attribute is unique or has its unique flag set.  If unique flag is set, returns one entry in database;
    ''if not marked unique, but desc allows unique entries (and sValueToCheck is passed in), returns that entry or, if value is not found Nothing.
    Public Function ExistingConstitAttribute(ByVal iTypeID As Integer, ByVal sValueToCheck As String, _
               ByVal bIsUnique As Boolean) As Eltelix.PIA.RE7.BBInterfaces.IBBAttribute

        ' Treating Nothing as "" lets the Trim call below run.
        If sValueToCheck Is Nothing Then
            sValueToCheck = ""
        End If

        ' Candidates come from AttributesByTypesID, so there is one per distinct untrimmed value,
        ' in sorted value order. Example: values "Gold" and "Silver", checking "Silver " with
        ' bIsUnique False returns the Silver item, while bIsUnique True returns the Gold item
        ' because the first candidate is taken.
        Dim aoAttributes() As Object = AttributesByTypesID(iTypeID, _
                                                           MIVOTRAAttributeServer.EAttributeCollectionType.REAttributes)
        If Not aoAttributes Is Nothing AndAlso aoAttributes.Length > 0 Then
            Dim sAttValue As String
            For Each oExistingAttribute As IBBAttribute In aoAttributes
                If oExistingAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_TYPE_ID) = iTypeID Then
                    If oExistingAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE) Is Nothing Then
                        sAttValue = ""
                    Else
                        sAttValue = CStr(oExistingAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE))
                    End If

                    ' Both sides are trimmed before the comparison, so "Gold " matches "Gold".
                    If modPlugin.EqualsIgnoreCase(sAttValue.Trim, sValueToCheck.Trim) Then
                        Return oExistingAttribute
                    ElseIf bIsUnique Then
                        Return oExistingAttribute
                    End If
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Drops the attribute arrays, the record table and the record cache. mREAttributes, moATS and
    ''' mSLAttributeTypes still hold their references afterwards.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        mMIVOTRAAttributes = Nothing
        mMIVOTRAAttributesPreUpdate = Nothing
        mHTAttributesByOther = Nothing
        mAttributeRecords = Nothing

    End Sub
#End Region

#Region " Private methods "

    ''' <summary>
    ''' Copies the table's records into an array in Hashtable enumeration order, which is not the
    ''' order they were added. Returns Nothing when the table is empty.
    ''' </summary>
    Private Function BuildAttributeRecords() As AttributeServerRecord()
        Dim iCount As Integer = 0
        If mHTAttributesByOther.Count > 0 Then
            Dim os(mHTAttributesByOther.Count - 1) As AttributeServerRecord
            Dim oEntry As DictionaryEntry
            For Each oEntry In mHTAttributesByOther
                os(iCount) = CType(oEntry.Value, AttributeServerRecord)
                iCount = iCount + 1
            Next
            Return os
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds one record per updated attribute whose type has a description. Each record links the
    ''' updated attribute to its pre-update and RE matches, and either match may be Nothing. A
    ''' record is created even when its key is already present, and it is then discarded.
    ''' </summary>
    Private Sub BuildAttributeServer()
        Dim osAttServerRecord As AttributeServerRecord = Nothing
        Dim sAttType As String
        If (Not mMIVOTRAAttributes Is Nothing) AndAlso (mMIVOTRAAttributes.Length <> 0) Then
            For Each oMIVOTRAAttribute As LO.Data.AttributeData In mMIVOTRAAttributes
                sAttType = moATS.GetAttributeTypeDescription(oMIVOTRAAttribute.AttributeTypeID)
                If Len(sAttType) > 0 Then
                    osAttServerRecord = New AttributeServerRecord
                    With osAttServerRecord
                        .AttributeTypeID = CStr(oMIVOTRAAttribute.AttributeTypeID)
                        ' AttributeType stays Nothing for type IDs of zero or less, even when a
                        ' description was found.
                        If oMIVOTRAAttribute.AttributeTypeID > 0 Then
                            .AttributeType = sAttType
                        End If
                        .AttributeDataType = CStr(oMIVOTRAAttribute.AttributeDataType)
                        .MIVOTRAAttribute = oMIVOTRAAttribute
                        .MIVOTRAAttributePreUpdate = GetMatchingPreUpdateAttribute(oMIVOTRAAttribute)
                        .EAAttribute = GetMatchingSystemAttribute(oMIVOTRAAttribute)
                    End With
                    If Not mHTAttributesByOther.ContainsKey(BuildKey(oMIVOTRAAttribute)) Then
                        mHTAttributesByOther.Add(BuildKey(oMIVOTRAAttribute), osAttServerRecord)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The key joins type ID, value and comments. Example: type 7, value "Red" and comments "x"
    ''' give "7::Red::x". A Nothing value or comment adds nothing between the separators.
    ''' </summary>
    Private Function BuildKey(ByVal oAttribute As LO.Data.AttributeData) As String
        BuildKey = oAttribute.AttributeTypeID & "::" & oAttribute.Value & "::" & oAttribute.Comments
    End Function


    ''' <summary>
    ''' Returns the first pre-update attribute with the same type ID and data type. For a type moATS
    ''' marks unique, the type alone decides. Otherwise only CHAR attributes match, and only on an
    ''' exact value. Example: a non-unique CHAR type with updated "Blue" and pre-update "Red" then
    ''' "Blue" returns the "Blue" entry. Non-unique attributes that are not CHAR get Nothing.
    ''' </summary>
    Private Function GetMatchingPreUpdateAttribute(ByVal oAttribute As LO.Data.AttributeData) As LO.Data.AttributeData
        If mMIVOTRAAttributesPreUpdate Is Nothing _
            OrElse mMIVOTRAAttributesPreUpdate.Length = 0 Then
            Return Nothing
        Else
            For Each oOldAttribute As LO.Data.AttributeData In mMIVOTRAAttributesPreUpdate
                If oOldAttribute.AttributeTypeID = oAttribute.AttributeTypeID _
                    AndAlso oOldAttribute.AttributeDataType = oAttribute.AttributeDataType Then
                    'Type and data type match
                    If moATS.AttributeMustBeUnique(oAttribute.AttributeTypeID) Then
                        'Just match on type because this attribute type can't have duplicate values in the database.
                        Return oOldAttribute
                    ElseIf oAttribute.AttributeDataType = bbAttributeTypes.CHAR _
                        AndAlso oOldAttribute.Value = oAttribute.Value Then
                        'Must match on type and value for char data types because you can have more than one entry of the same type.
                        Return oOldAttribute
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Applies the same rules against the RE collection, but uniqueness comes from each RE
    ''' attribute's MustBeUnique flag rather than moATS. The value is compared with the RE
    ''' ATTRIBUTE_VALUE field as it is stored.
    ''' </summary>
    Private Function GetMatchingSystemAttribute(ByVal oAttribute As LO.Data.AttributeData) As IBBAttribute
        If mREAttributes Is Nothing _
            OrElse mREAttributes.Count = 0 Then
            Return Nothing
        Else
            For Each oREAttribute As IBBAttribute In mREAttributes
                If oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_TYPE_ID) = oAttribute.AttributeTypeID _
                    AndAlso oREAttribute.AttributeDataType = oAttribute.AttributeDataType Then
                    'Type and data type match
                    If oREAttribute.MustBeUnique Then
                        Return oREAttribute
                    ElseIf oREAttribute.AttributeDataType = bbAttributeTypes.CHAR _
                        AndAlso oREAttribute.Fields(EATTRIBUTEFields.ATTRIBUTE_VALUE) = oAttribute.Value Then
                        Return oREAttribute
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' One pairing row. The type ID and data type are kept as strings, and the pre-update and RE
    ''' members are Nothing when no match was found.
    ''' </summary>
    Public Class AttributeServerRecord
        Public AttributeTypeID As String
        Public AttributeType As String
        Public AttributeDataType As String
        Public MIVOTRAAttribute As LO.Data.AttributeData
        Public MIVOTRAAttributePreUpdate As LO.Data.AttributeData
        Public EAAttribute As IBBAttribute
    End Class

    ''' <summary>
    ''' Selects which source the query methods read: 0 is the pre-update array, 1 the updated array
    ''' and 2 the RE collection.
    ''' </summary>
    Public Enum EAttributeCollectionType As Integer
        MIVOTRAOriginalData = 0
        MIVOTRAUpdatedData = 1
        REAttributes = 2
    End Enum

End Class
