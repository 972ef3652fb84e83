' Builds a read of one constituent's link row and profile fields, and turns it into the
' merge-constituent object used in the online merge. GetMergeConstituent asks GetSQL for a
' constituent query, then runs it with the constituent ID bound to the single "?" placeholder.
' GetSQL adds a fixed block of query fields, then one column per mapped attribute, phone and email
' type. GetMergeConstituentFromDataSet reads those columns back by position. Both steps walk the
' same cached mapping lists, so their order must stay in step, and the Original* properties must
' be set before a fields read so the email status can be worked out.
Imports System.Text.RegularExpressions
Imports Eltelix
Imports Eltelix.OpenAPI.Proxy.V1_0
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.REQUEX
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.WebServices.Adapter.Common
Imports Eltelix.WebServices.Adapter.RE
Imports Eltelix.WebServices.DTO.RE
Imports Eltelix.WebServices.DTO.RE.LO

Partial Friend NotInheritable Class MergeConstituentHelper

#Region "Private Constants"

    ''' <summary>
    ''' Token the SQL rewrites look for. String.Replace is case-sensitive, so only uppercase
    ''' occurrences are rewritten, and the lowercase "where" that the rewrites insert is never
    ''' matched again.
    ''' </summary>
    Private Const WhereClause = "WHERE"

#End Region

#Region "Private Properties"

    ''' <summary>
    ''' Supplies the SuperData key and, when it has one, the session context used for every query
    ''' here.
    ''' </summary>
    Private _plugin As Plugin

    ''' <summary>
    ''' Per-instance caches filled on first use. GetSQL and the data-set reader both walk these
    ''' lists, so reusing the same list keeps the extra columns and the read positions aligned.
    ''' </summary>
    Private _mappedAttributeTypes As List(Of AttributeType)
    Private _mappedPhoneTypes As List(Of TableEntryMapping)
    Private _mappedEmailTypes As List(Of TableEntryMapping)

    ''' <summary>
    ''' Fallback context, used only when _plugin.SessionContext is Nothing.
    ''' </summary>
    Private Property _pluginContext As IBBSessionContext

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Read by the email-status step in GetMergeConstituentFromDataSet, so callers set these before
    ''' requesting fields.
    ''' </summary>
    Public Property OriginalLuminateEmailAddress As String
    Public Property OriginalREEmailAddress As String
    Public Property OriginalEmailStatus As String

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Keeps callers from building a helper without a plugin, which every query path dereferences.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Leaves _pluginContext as Nothing, so this form needs a plugin whose SessionContext is set.
    ''' </summary>
    Public Sub New(ByVal plugin As Plugin)
        _plugin = plugin
    End Sub

    Public Sub New(ByVal plugin As Plugin, ByVal pluginContext As IBBSessionContext)
        _plugin = plugin
        Me._pluginContext = pluginContext
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' The linked constituent as the online merge sends it: its online ID and versions, and with
    ''' getFields its profile fields. Nothing when the record has no online link.
    ''' </summary>
    Public Function GetMergeConstituent(ByVal constituentID As Integer, ByVal getFields As Boolean) As OpenAPI.Proxy.V1_0.DTO.MergeConstituent
        ' Prefers the plugin's own session context and falls back to the one passed to the
        ' constructor.
        Dim context As IBBSessionContext = If(_plugin.SessionContext, _pluginContext)
        Dim sud As CSuperData = CType(context.SuperData(_plugin.SDLK1), CSuperData)
        ' The object array binds constituentID to the "?" that GetSQL places in the WHERE clause.
        Dim sd As CDataSet = sud.DataSets.Add(GetSQL(getFields), CType(128 * 1024, sudRecordsetFlags), "", 0, New Object() {constituentID})
        Try
            sd.OpenDataSet()
            ' The inner join to LuminateRecord yields no row for an unlinked record, giving
            ' Nothing; the Finally block still closes the data set on this early return.
            If sd.Eof Then Return Nothing
            Return GetMergeConstituentFromDataSet(sd, getFields)
        Finally
            sd.closeDS()
        End Try
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Produces a parameterised SQL string for one constituent. It lets the query object generate
    ''' the base SELECT, prepends the LuminateRecord columns, applies the state and email rewrites,
    ''' joins LuminateRecord with the ID filter, and adds nolock hints.
    ''' </summary>
    Private Function GetSQL(ByVal getFields As Boolean) As String
        Dim queryObject As QueryObjects
        If _plugin.SessionContext IsNot Nothing Then
            queryObject = New QueryObjects(_plugin.SessionContext, bbQueryTypes.bbQueryConstit)
        Else
            queryObject = New QueryObjects(_pluginContext, bbQueryTypes.bbQueryConstit)
        End If

        Using queryObject
            ' Includes deceased constituents so a deceased record can still be merged.
            queryObject.QueryHeader.DeceasedConstituents = True

            Dim selectFields = queryObject.SqlStmt.SelectFields

            'Always Select the Constit_ID
            selectFields.add(349)

            ' After the six LuminateRecord columns and the ID column, these adds land at
            ' FastFields 7 through 55 in this exact order. Inserting, removing or reordering one
            ' shifts every index GetMergeConstituentFromDataSet reads, including the start of the
            ' mapped block at 56.
            If getFields Then
                selectFields.add(884)
                selectFields.add(376)
                selectFields.add(689)
                selectFields.add(375)
                selectFields.add(690)
                selectFields.add(424)
                selectFields.add(423)
                selectFields.add(422)
                selectFields.add(358)
                selectFields.add(370)
                selectFields.add(886)
                selectFields.add(887)
                selectFields.add(752)
                selectFields.add(881)
                selectFields.add(755)
                selectFields.add(1527)
                selectFields.add(758)
                selectFields.add(759)
                selectFields.add(350)
                selectFields.add(486)
                selectFields.add(791)
                selectFields.add(484)
                selectFields.add(13529)
                selectFields.add(859)
                selectFields.add(860)
                selectFields.add(861)
                selectFields.add(13530)
                selectFields.add(94543)
                selectFields.add(13562)
                selectFields.add(89941)
                selectFields.add(89900)
                selectFields.add(89919)
                selectFields.add(89911)
                selectFields.add(89936)
                selectFields.add(89903)
                selectFields.add(89905)
                selectFields.add(101488)
                selectFields.add(90697)
                selectFields.add(94314)
                selectFields.add(90696)
                selectFields.add(90706)
                selectFields.add(90707)
                selectFields.add(90708)
                selectFields.add(90714)
                selectFields.add(90725)
                selectFields.add(90730)
                selectFields.add(90716)
                selectFields.add(692)
                selectFields.add(691)
                ' Mapped columns come after the fixed block and in the order attributes, phones,
                ' emails, matching the reader's loops.
                AddMappedAttributesToSelectFields(selectFields)
                AddMappedPhonesToSelectFields(selectFields)
                AddMappedEmailsToSelectFields(selectFields)
            End If

            ' The generated text must start with "SELECT " (7 characters). Substring(7) drops it
            ' so the LuminateRecord columns become FastFields 0 through 5 and the query's own
            ' columns start at 6.
            Dim sql As String = queryObject.GetSql()

            sql = "SELECT LuminateRecord.Action ""Action"", LuminateRecord.REVersion ""REVersion"", LuminateRecord.LOVersion ""LoVersion"", LuminateRecord.LuminateID ""LuminateID"", LuminateRecord.ui, LuminateRecord.up, " & sql.Substring(7)

            If getFields Then
                ' Runs before the WHERE replacement below, while the generated text still has its
                ' single uppercase WHERE.
                sql = FixupStateSql(sql)
                ' Rewrites WHERE into "left join … WHERE <first-email filter> and", so the final
                ' replacement yields "where RECORDS.ID = ? and <email filter> and <original
                ' conditions>".
                sql = FixupPhoneEmailSql(sql, "CONSTIT_PREFERRED_EMAILS", WhereTopEmailAddressSql)
            End If

            'INNER JOIN to LuminateRecord Big brother record, Also add the WHERE clause at the record so search can easly add to it.
            sql = sql.Replace(WhereClause, "inner join dbo.LuminateRecord (nolock) on LuminateRecord.RecordID = RECORDS.ID where RECORDS.ID = ? and ")

            ' Applied last so the hints also cover the rewritten text.
            Return AddNoLockToSQL(sql)
        End Using
    End Function

    ''' <summary>
    ''' Inserts SQL Server (nolock) hints by exact, case-sensitive text match against the
    ''' generator's output. A table reference written differently is left without a hint, and adding
    ''' a new join table here needs the same uppercase "AS" pattern.
    ''' </summary>
    Private Function AddNoLockToSQL(ByVal sql As String) As String
        sql = sql.Replace("FROM DBO.RECORDS AS RECORDS", "FROM DBO.RECORDS (nolock) AS RECORDS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.TABLEENTRIES AS", "LEFT OUTER JOIN DBO.TABLEENTRIES (nolock) AS")
        sql = sql.Replace("INNER JOIN DBO.CAPREFERRED AS", "INNER JOIN DBO.CAPREFERRED (nolock) AS")
        sql = sql.Replace("INNER JOIN DBO.ADDRESS AS", "INNER JOIN DBO.ADDRESS (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.STATES AS", "LEFT OUTER JOIN DBO.STATES (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.QSPOUSE AS", "LEFT OUTER JOIN DBO.QSPOUSE (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.SEARCHNAME AS", "LEFT OUTER JOIN DBO.SEARCHNAME (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.QBUSINESS AS", "LEFT OUTER JOIN DBO.QBUSINESS (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.RECORDS AS", "LEFT OUTER JOIN DBO.RECORDS (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.CONSTIT_ADDRESS AS", "LEFT OUTER JOIN DBO.CONSTIT_ADDRESS (nolock) AS")
        sql = sql.Replace("LEFT OUTER JOIN DBO.ADDRESS AS", "LEFT OUTER JOIN DBO.ADDRESS (nolock) AS")

        Return sql
    End Function
    ''' <summary>
    ''' Reads the current row by fixed column position: 1–3 are the two versions and the online ID,
    ''' 4–5 the online credentials, 6 the ID used as MemberId, and 7–55 the fixed profile fields.
    ''' Mapped attributes, phones and emails follow from 56 in the cached list order.
    ''' </summary>
    Private Function GetMergeConstituentFromDataSet(ByVal dataSet As CDataSet, ByVal getFields As Boolean) As OpenAPI.Proxy.V1_0.DTO.MergeConstituent

        Dim mergeConstituents As New OpenAPI.Proxy.V1_0.DTO.MergeConstituent

        'get the version
        mergeConstituents.RevisionId = Utility.ConvertDatabaseValue(Of Integer)(dataSet.FastFields(1))
        ' Column 2 is the LoVersion alias, column 3 LuminateID.
        mergeConstituents.ExternalRevisionId = Utility.ConvertDatabaseValue(Of Integer)(dataSet.FastFields(2))
        mergeConstituents.ConvioId = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(3))
        ' Column 6 is the first column of the generated query, the always-selected ID.
        mergeConstituents.MemberId = CInt(Utility.ConvertDatabaseValue(Of Integer?)(dataSet.FastFields(6))).ToString

        If getFields Then


            Dim mergeConstituentFields = New List(Of OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField)

            'Add the Online Member Fields
            If Not String.IsNullOrEmpty(CStr(dataSet.FastFields(4))) AndAlso Not String.IsNullOrEmpty(CStr(dataSet.FastFields(5))) Then
                ' Username and encrypted password are sent as a pair, only when both columns 4 and
                ' 5 are non-empty; otherwise neither field is added.
                mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "OnlineUsername", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(4))})
                mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "OnlineEncryptedPassword", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(5))})
            End If

            ' Unlike the casual and formal salutations below, this one is sent unconditionally.
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Salutation", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(7))})

            Dim casOut As String = Nothing
            ' The casual salutation is sent only when field 8 is positive or flag 54 is set;
            ' otherwise the field goes out with a Nothing value.
            If Utility.ConvertDatabaseValue(Of Integer)(dataSet.FastFields(8)) > 0 OrElse Utility.ConvertDatabaseValue(Of BBBoolean)(dataSet.FastFields(54)).Value Then
                casOut = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(9))
            End If
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SalutationCasual", .Value = casOut})

            Dim formalSalOut As String = Nothing
            ' Same rule as the casual salutation, using columns 10 and 55 to decide and column 11
            ' for the text.
            If Utility.ConvertDatabaseValue(Of Integer)(dataSet.FastFields(10)) > 0 OrElse Utility.ConvertDatabaseValue(Of BBBoolean)(dataSet.FastFields(55)).Value Then
                formalSalOut = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(11))
            End If
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SalutationFormal", .Value = formalSalOut})

            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "FirstName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(12))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "MiddleName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(13))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "LastName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(14))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "MaidenName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(15))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Nickname", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(16))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Suffix", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(17))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "ProfessionalSuffix", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(18))})
            ' Dates and yes/no values go through LO.Common.FormatDatabaseValue rather than a plain
            ' string conversion.
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "BirthDate", .Value = LO.Common.FormatDatabaseValue(Of BBDate)(dataSet.FastFields(19))})

            Dim realGender = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(20))
            ' "Unknown" is sent as Nothing rather than as text.
            If realGender = "Unknown" Then
                realGender = Nothing
            End If
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Gender", .Value = realGender})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "MaritalStatus", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(21))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Deceased", .Value = LO.Common.FormatDatabaseValue(Of BBBoolean)(dataSet.FastFields(22))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Ethnicity", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(23))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Religion", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(24))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "ImportId", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(25))})

            'Home Address fields
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeCity", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(26))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeState", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(27))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomePostalCode", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(28))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeCountry", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(29))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeStreet1", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(30))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeStreet2", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(31))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeStreet3", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(32))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeCounty", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(33))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "HomeAddressImportId", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(34))})
            ' Column 35 is negated before formatting, so True there is sent as opt-out False and
            ' False as True.
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "PostalMailOptOut", .Value = LO.Common.FormatDatabaseValue(Of Boolean)(Not Utility.ConvertDatabaseValue(Of BBBoolean)(dataSet.FastFields(35)).Value)})

            'Spouse Informaiton 
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseTitle", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(36))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseFirstName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(37))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseMiddleName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(38))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseLastName", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(39))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseSuffix", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(40))})

            Dim realSpouseGender = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(41))
            ' Same "Unknown" to Nothing rule as the constituent's gender.
            If realSpouseGender = "Unknown" Then
                realSpouseGender = Nothing
            End If
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseGender", .Value = realSpouseGender})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "SpouseImportId", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(42))})

            ' Formatted directly, without the inversion used for postal opt-out.
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmailOptOut", .Value = LO.Common.FormatDatabaseValue(Of BBBoolean)(dataSet.FastFields(43))})

            'Work Information
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "WorkTitle", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(44))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Occupation", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(45))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "Employer", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(46))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerStreet1", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(47))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerStreet2", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(48))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerStreet3", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(49))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerCity", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(50))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerState", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(51))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerPostalCode", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(52))})
            mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmployerCountry", .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(53))})

            'Add the Communications
            Dim fieldPointer As Integer = 56

            ' The filter (non-empty name and constituent record type) must match
            ' AddMappedAttributesToSelectFields exactly. An attribute that passes here but was not
            ' selected, or the reverse, shifts every later column.
            For Each atribute As AttributeType In GetMappedAttributeTypes()
                If Not String.IsNullOrEmpty(atribute.Name) AndAlso atribute.RecordType = AttributeRecordType.Constituent Then
                    If atribute.DataType = AttributeDataType.DateTime OrElse atribute.DataType = AttributeDataType.PartialDate Then
                        ' Attribute fields are keyed by the attribute type ID, not by a universal
                        ' field name.
                        mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = atribute.ID.Value, .Value = LO.Common.FormatDatabaseValue(Of BBDate)(dataSet.FastFields(fieldPointer))})
                    ElseIf atribute.DataType = AttributeDataType.YesNo Then
                        mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = atribute.ID.Value, .Value = LO.Common.FormatDatabaseValue(Of BBBoolean)(dataSet.FastFields(fieldPointer))})
                    Else
                        mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = atribute.ID.Value, .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(fieldPointer))})
                    End If

                    ' Advances only for attributes that passed the filter, because only those got
                    ' a column.
                    fieldPointer = fieldPointer + 1
                End If
            Next

            ' GetMappedPhoneTypes already dropped entries without a universal name, and
            ' AddMappedPhonesToSelectFields walks the same cached list, so no filter is needed
            ' here.
            For Each phoneType As TableEntryMapping In GetMappedPhoneTypes()
                mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = phoneType.UniversalFieldName, .Value = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(fieldPointer))})
                fieldPointer = fieldPointer + 1
            Next

            'Determine the Email Address Status
            Dim currentEmailAddress = String.Empty
            ' Each email column is sent as a field. The one whose universal name is "EMAIL" in any
            ' case becomes the address compared below; if none matches, the compared value stays
            ' empty.
            For Each emailType As TableEntryMapping In GetMappedEmailTypes()
                Dim curEmailAddress = Utility.ConvertDatabaseValue(Of String)(dataSet.FastFields(fieldPointer))
                mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = emailType.UniversalFieldName, .Value = curEmailAddress})
                If emailType.UniversalFieldName.ToUpper = "EMAIL" Then
                    currentEmailAddress = curEmailAddress
                End If
                fieldPointer = fieldPointer + 1
            Next

            ' Example: Luminate had a@x and the RE had b@x. If the current address is a@x, the
            ' stored status is sent. If it is c@x, "Good" is sent. If it is b@x, no EmailStatus
            ' field is added at all.
            If modPlugin.EqualsIgnoreCase(currentEmailAddress, OriginalLuminateEmailAddress) Then
                'Email Address Hasn't updated use older status on DB
                mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmailStatus", .Value = OriginalEmailStatus})
            ElseIf Not modPlugin.EqualsIgnoreCase(currentEmailAddress, OriginalREEmailAddress) Then
                'Email Address Is different from both the original Luminate and the RE address if we just saved, Mark it good
                mergeConstituentFields.Add(New OpenAPI.Proxy.V1_0.DTO.MergeConstituentsField With {.UniversalAttrId = "EmailStatus", .Value = "Good"})
            End If

            ' Field is only set when getFields is True; otherwise it keeps whatever the new object
            ' starts with.
            mergeConstituents.Field = mergeConstituentFields.ToArray()
        End If

        Return mergeConstituents
    End Function

    ''' <summary>
    ''' Adds one column per mapped constituent attribute, reusing the same query field and setting
    ''' its AttributeType to the attribute ID, with the same filter and order as the reader.
    ''' </summary>
    Private Sub AddMappedAttributesToSelectFields(ByRef selectFields As CSelectFields)

        For Each atribute As AttributeType In GetMappedAttributeTypes()
            If Not String.IsNullOrEmpty(atribute.Name) AndAlso atribute.RecordType = AttributeRecordType.Constituent Then
                selectFields.add(656).AttributeType = atribute.ID.Value
            End If
        Next

    End Sub
    ''' <summary>One column per mapped phone type (its number), in the cached list order.</summary>
    Private Sub AddMappedPhonesToSelectFields(ByRef selectFields As CSelectFields)
        For Each phone As TableEntryMapping In GetMappedPhoneTypes()
            ' Each column is the same query field narrowed to one phone type by its table-entry
            ' ID.
            selectFields.add(ConstituentQueryFields.SpecificPhoneTypeNumber).PhoneType = phone.ID
        Next
    End Sub

    ''' <summary>One column per mapped email type (its address), in the cached list order.</summary>
    Private Sub AddMappedEmailsToSelectFields(ByRef selectFields As CSelectFields)
        For Each email As TableEntryMapping In GetMappedEmailTypes()
            ' Uses the same query field as phones, narrowed by the email table-entry ID, and keeps
            ' the cached email list order the reader expects.
            selectFields.add(ConstituentQueryFields.SpecificPhoneTypeNumber).PhoneType = email.ID
        Next
    End Sub

    ''' <summary>
    ''' Queries the attribute types joined to LuminateAttributeType on the first call and caches the
    ''' result. An empty result is cached too, since the cache check is only for Nothing.
    ''' </summary>
    Private Function GetMappedAttributeTypes() As List(Of AttributeType)
        If _mappedAttributeTypes IsNot Nothing Then
            Return _mappedAttributeTypes
        End If

        Dim mappedAttributeTypes As New List(Of AttributeType)()


        Dim conn As REDataBaseAccess
        If _plugin.SessionContext IsNot Nothing Then
            conn = New REDataBaseAccess(_plugin.SessionContext)
        Else
            conn = New REDataBaseAccess(_pluginContext)
        End If

        conn.OpenConnection(REDataBaseAccess.EConnectionType.User)
        Using sqlConnection = conn.SQLConnection()
            Using sqlCommand = sqlConnection.CreateCommand()
                sqlCommand.CommandType = Data.CommandType.Text
                sqlCommand.CommandText = "select AttributeTypes.AttributeTypesID, AttributeTypes.Description, AttributeTypes.RecordType, AttributeTypes.TypeOfData from dbo.LuminateAttributeType inner join dbo.AttributeTypes on AttributeTypes.AttributeTypesID = LuminateAttributeType.AttributeTypesID "
                Using results = sqlCommand.ExecuteReader()
                    Do While results.Read()
                        ' RecordType and TypeOfData are converted straight to the enums that the
                        ' filter and the date/yes-no/text choice test.
                        mappedAttributeTypes.Add(New AttributeType With {.ID = Utility.ConvertDatabaseValue(Of Integer)(results.GetValue(0)), .Name = Utility.ConvertDatabaseValue(Of String)(results.GetValue(1)), .RecordType = Utility.ConvertDatabaseValue(Of AttributeRecordType)(results.GetValue(2)), .DataType = Utility.ConvertDatabaseValue(Of AttributeDataType)(results.GetValue(3))})
                    Loop
                End Using
            End Using
        End Using

        conn.CloseConnection()
        ' Cached only after a full read, so a failed query leaves the cache empty and the next
        ' call retries.
        _mappedAttributeTypes = mappedAttributeTypes

        Return _mappedAttributeTypes

    End Function

    ''' <summary>
    ''' Caches the phone mappings that have a universal name, in the order the mapping query returns
    ''' them.
    ''' </summary>
    Private Function GetMappedPhoneTypes() As List(Of TableEntryMapping)
        If _mappedPhoneTypes IsNot Nothing Then
            Return _mappedPhoneTypes
        End If

        Dim mappedPhoneTypesOutout As New List(Of TableEntryMapping)
        Dim mappedPhoneTypes As List(Of TableEntryMapping)

        ' The filter text is spliced into the SQL and the code table ID is bound as a parameter.
        mappedPhoneTypes = GetMappedTableEntryTypes("LuminatePhoneTypeMapping", "TABLEENTRIES.PHONETYPE in (1,2,5)", 5014)

        ' GetMappedTableEntryTypes may return active entries with no mapping; those are dropped
        ' here so no column or field is made for them.
        For Each phone As TableEntryMapping In mappedPhoneTypes.Where(Function(x) Not String.IsNullOrEmpty(x.UniversalFieldName))
            mappedPhoneTypesOutout.Add(phone)
        Next

        _mappedPhoneTypes = mappedPhoneTypesOutout

        Return _mappedPhoneTypes
    End Function

    ''' <summary>
    ''' Same as the phone list, with a different mapping table and PHONETYPE filter.
    ''' </summary>
    Private Function GetMappedEmailTypes() As List(Of TableEntryMapping)
        If _mappedEmailTypes IsNot Nothing Then
            Return _mappedEmailTypes
        End If

        Dim mappedEmailTypesOutout As New List(Of TableEntryMapping)
        Dim mappedEmailTypes As List(Of TableEntryMapping)
        mappedEmailTypes = GetMappedTableEntryTypes("LuminateEmailTypeMapping", "TABLEENTRIES.PHONETYPE = 3", 5014)
        For Each email As TableEntryMapping In mappedEmailTypes.Where(Function(x) Not String.IsNullOrEmpty(x.UniversalFieldName))
            mappedEmailTypesOutout.Add(email)
        Next

        _mappedEmailTypes = mappedEmailTypesOutout
        Return _mappedEmailTypes
    End Function

    ''' <summary>
    ''' Returns table entries from one code table that are either active or mapped. Rows come
    ''' ordered by long description, which fixes the column order GetSQL and the reader share. The
    ''' mapping table and filter become part of the SQL text, and the code table ID is a parameter.
    ''' </summary>
    Private Function GetMappedTableEntryTypes(ByVal mappingTableName As String, ByVal additionalFilter As String, ByVal codeTablesId As Integer) As List(Of TableEntryMapping)
        Dim tableEntryTypes As New List(Of TableEntryMapping)

        Dim conn As REDataBaseAccess
        If _plugin.SessionContext IsNot Nothing Then
            conn = New REDataBaseAccess(_plugin.SessionContext)
        Else
            conn = New REDataBaseAccess(_pluginContext)
        End If

        conn.OpenConnection(REDataBaseAccess.EConnectionType.User)

        Using sqlConnection = conn.SQLConnection()
            Using sqlCommand = sqlConnection.CreateCommand()
                sqlCommand.CommandType = Data.CommandType.Text

                sqlCommand.CommandText = FixUpTableEntryMappingSql(GetTableEntryMappingsSql, mappingTableName, additionalFilter)
                sqlCommand.Parameters.AddWithValue("@CODETABLESID", codeTablesId)

                Using results = sqlCommand.ExecuteReader()
                    Do While results.Read()
                        Dim active = Utility.ConvertDatabaseValue(Of BBBoolean)(results.GetValue(2))
                        Dim mappedName = Utility.ConvertDatabaseValue(Of String)(results.GetValue(3))
                        ' An inactive entry is still kept when it has a mapping, so mapped types
                        ' keep their columns after being deactivated.
                        If active.Value OrElse Not String.IsNullOrEmpty(mappedName) Then
                            tableEntryTypes.Add(New TableEntryMapping With {.ID = Utility.ConvertDatabaseValue(Of Integer)(results.GetValue(0)), .Name = Utility.ConvertDatabaseValue(Of String)(results.GetValue(1)), .UniversalFieldName = mappedName})
                        End If
                    Loop
                End Using
            End Using
        End Using

        conn.CloseConnection()

        Return tableEntryTypes
    End Function

    Private Function FixUpTableEntryMappingSql(ByVal sql As String, ByVal mappingTableName As String, ByVal additionalFilter As String) As String
        sql = sql.Replace("~TableName~", mappingTableName)
        If String.IsNullOrEmpty(additionalFilter) Then
            sql = sql.Replace("~AdditionalFilter~", String.Empty)
        Else
            sql = sql.Replace("~AdditionalFilter~", " and (" & additionalFilter & ") ")
        End If

        Return sql
    End Function

    ''' <summary>
    ''' Joins the given view to the first CONSTIT_ADDRESS_PHONES alias in the query and prefixes the
    ''' WHERE with the given filter. For example, alias T_4 gives "left join
    ''' dbo.CONSTIT_PREFERRED_EMAILS on CONSTIT_PREFERRED_EMAILS.CONSTITADDRESSPHONESID =
    ''' T_4.CONSTITADDRESSPHONESID WHERE &lt;filter&gt; and &lt;old conditions&gt;".
    ''' </summary>
    Private Function FixupPhoneEmailSql(ByVal sql As String, ByVal viewName As String, ByVal where As String) As String
        Dim joinRegex As New Regex("JOIN DBO.CONSTIT_ADDRESS_PHONES AS (?'Alias'T_[0-9]+)")
        Dim retVal = String.Empty

        Dim tablealias As String = String.Empty
        Dim match As Match = joinRegex.Match(sql)
        If match.Success Then
            tablealias = match.Groups("Alias").Value
        End If

        ' Rewrites only when an alias was found and WHERE appears exactly once,
        ' case-insensitively; otherwise the SQL is returned unchanged.
        If Not String.IsNullOrEmpty(tablealias) And sql.IndexOf(WhereClause, StringComparison.InvariantCultureIgnoreCase) = sql.LastIndexOf(WhereClause, StringComparison.InvariantCultureIgnoreCase) Then
            'Phone View Needs to be connected
            retVal = sql.Replace(WhereClause, "left join dbo." & viewName & " on " & viewName & ".CONSTITADDRESSPHONESID = " & tablealias & ".CONSTITADDRESSPHONESID WHERE " & where)
        Else
            retVal = sql
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' For every join to STATES, switches that alias's LONGDESCRIPTION column to SHORTDESCRIPTION,
    ''' so T_7.LONGDESCRIPTION becomes T_7.SHORTDESCRIPTION. Other tables' LONGDESCRIPTION columns
    ''' are untouched because the match includes the alias.
    ''' </summary>
    Private Function FixupStateSql(ByVal sql As String) As String
        Dim joinRegex As New Regex("JOIN DBO.STATES AS (?'Alias'T_[0-9]+)")
        Dim retVal As String = sql

        Dim tableAlias As String = String.Empty
        Dim matches As MatchCollection = joinRegex.Matches(sql)

        ' Handles every STATES join, since home and employer addresses can each bring their own
        ' alias.
        For Each match As Match In matches
            If match.Success Then
                tableAlias = match.Groups("Alias").Value
                If Not String.IsNullOrEmpty(tableAlias) Then
                    ' Find where they include long description and replace it with short description
                    retVal = retVal.Replace(tableAlias + ".LONGDESCRIPTION", tableAlias + ".SHORTDESCRIPTION")
                End If
            End If
        Next

        Return retVal

    End Function
#End Region

#Region "SQL"
    Private Const GetTableEntryMappingsSql As String = "select TABLEENTRIES.TABLEENTRIESID, TABLEENTRIES.LONGDESCRIPTION, TABLEENTRIES.Active, [~TableName~].UniversalName from dbo.TABLEENTRIES left outer join dbo.[~TableName~] on TABLEENTRIES.TABLEENTRIESID = [~TableName~].TableEntriesId where (CODETABLESID = @CODETABLESID) ~AdditionalFilter~ order by LONGDESCRIPTION asc"

    ''' <summary>
    ''' Keeps only the preferred email with the lowest SEQUENCE for the constituent, or passes a
    ''' constituent with no preferred emails so the left join's nulls still return one row. The
    ''' trailing "and " chains it onto the existing conditions.
    ''' </summary>
    Private ReadOnly WhereTopEmailAddressSql As String = "(CONSTIT_PREFERRED_EMAILS.CONSTITADDRESSPHONESID = (select top 1 InnerEmails.CONSTITADDRESSPHONESID from CONSTIT_PREFERRED_EMAILS as InnerEmails where InnerEmails.CONSTIT_ID = RECORDS.ID order by InnerEmails.SEQUENCE asc) or RECORDS.ID not in (select CONSTIT_ID from dbo.CONSTIT_PREFERRED_EMAILS) ) and "

#End Region

End Class
