Imports System.Web.UI.WebControls
Imports System.Collections.Generic
Imports RalsaTec.Interfaces
Imports RalsaTec.API.DataObjects

Namespace API.Utility
  ''' <summary>
  ''' Code table lookups and list loading. Each operation has an eCodeTableIds overload and an
  ''' Integer overload, so table ids outside the enum can still be passed.
  ''' </summary>
  Public MustInherit Class CodeTables

#Region " Public Methods "

#Region " Code Tables "

    ''' <summary>
    '''   Returns a list of active code table entries
    '''   Mapped to Raisers Edge Code Tables and entries
    ''' </summary>
    ''' <param name="CodeTableID">The code table id to query </param>
    ''' <returns>Array of codetable entries</returns>
    Public MustOverride Function CodeTableEntries(ByVal CodeTableID As eCodeTableIds, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal Context As eContext = eContext.Unknown) As Generic.List(Of CodeTableEntry)
    ''' <summary>
    ''' Integer overload for ids outside eCodeTableIds. System defaults to eCRM and Context to
    ''' Unknown.
    ''' </summary>
    Public MustOverride Function CodeTableEntries(ByVal CodeTableID As Integer, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal Context As eContext = eContext.Unknown) As Generic.List(Of CodeTableEntry)

    ''' <summary>
    ''' Loads a list box with the specified code table
    ''' </summary>
    ''' <param name="oListControl">The listcontrol to Load</param>
    ''' <param name="tableid">The CodeTable to load with</param>
    ''' <param name="selectedValues">String - A list of values to pre select.</param>
    ''' <param name="UseDescriptionAsValue">If True, the returned values of the list will have it's description instead of it's Id for the value of the listcontrol items. Leave False to use the Id of the codetable entry as the value.</param>
    ''' <param name="UseShortDescription">if True, Uses the short desc as the text for each list item.</param>
    ''' <param name="AddValueIfNotFound">If True, it will add the value of selectedValues(s) to the listcontrol if it is not found in the code table.</param>
    ''' <param name="UseShortDescriptionAsValue">If True, the returned values of the list will have it's short description instead of it's Id for the value of the listcontrol items.</param>
    ''' <param name="Blank">Tells the list what to do as far as a blank item is concerned at the top of the list.</param>
    ''' <param name="AddOther">If True, adds an "Other" option to the end of the list.</param>
    ''' <param name="System">Either eCRM or eACC</param>
    ''' <param name="sSelectedItemsDelim">The delimiter used to seperate the values in selectedValues</param>
    ''' <param name="IncludeItemsList">List of Ids to include in the list control's items. If the items are present in the code table then they will be loaded into the items collection.</param>
    Public MustOverride Sub LoadListWithCodeTableEntries(ByVal oListControl As ListControl, ByVal tableid As eCodeTableIds, Optional ByVal selectedValues As String = "", Optional ByVal UseDescriptionAsValue As Boolean = False, Optional ByVal UseShortDescription As Boolean = False, Optional ByVal AddValueIfNotFound As Boolean = True, Optional ByVal UseShortDescriptionAsValue As Boolean = False, Optional ByVal Blank As EListBlankItem = EListBlankItem.eBlank, Optional ByVal AddOther As Boolean = False, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal sSelectedItemsDelim As String = ";", Optional ByVal IncludeItemsList As ArrayList = Nothing)
    ''' <summary>
    ''' Integer overload with the same defaults. AddValueIfNotFound is True, so a selected value
    ''' missing from the table is added unless this is turned off. Values are split on a semicolon
    ''' by default, so "3;7" selects two entries, and a blank item is shown unless Blank says
    ''' otherwise.
    ''' </summary>
    Public MustOverride Sub LoadListWithCodeTableEntries(ByVal oListControl As ListControl, ByVal tableid As Integer, Optional ByVal selectedValues As String = "", Optional ByVal UseDescriptionAsValue As Boolean = False, Optional ByVal UseShortDescription As Boolean = False, Optional ByVal AddValueIfNotFound As Boolean = True, Optional ByVal UseShortDescriptionAsValue As Boolean = False, Optional ByVal Blank As EListBlankItem = EListBlankItem.eBlank, Optional ByVal AddOther As Boolean = False, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal sSelectedItemsDelim As String = ";", Optional ByVal IncludeItemsList As ArrayList = Nothing)


    ''' <summary>
    ''' Hidden from IntelliSense and obsolete, since the enum overloads accept the site-specific
    ''' table ids directly. otherCodeTableId defaults to 0.
    ''' </summary>
    <ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    <Obsolete("All codetable methods can take the eCodeTableIds enum which includes the NetCommunity specific code table ids. This translation method is no longer needed.")> _
    Public MustOverride Function NetCommunityCodeTable(ByVal codeTable As eMIVOTRACodeTable, Optional ByVal otherCodeTableId As Integer = 0) As Integer

    ''' <summary>
    ''' Decodes a code table value's description
    ''' doesn't care if a code is active or not
    ''' works across multiple codes with the same value in a table
    '''  (one for add and one for edit)
    ''' </summary>
    ''' <param name="tableID">eCodeTableIDs enumerator - The codetable to query</param>
    ''' <param name="value">integer - The value used as the join between BBPS and MIVOTRA</param>
    ''' <param name="ReturnShortDesc">Boolean - Returns the shortdescription instead of the longdesc if set to true</param>
    ''' <returns>String - The value's description</returns>
    Public MustOverride Function CodeTableEntryDescription(ByVal tableID As eCodeTableIds, ByVal value As Integer, Optional ByVal ReturnShortDesc As Boolean = False, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal Context As eContext = eContext.Unknown) As String
    ''' <summary>
    ''' Integer overload. Per the summary above, inactive entries still decode.
    ''' </summary>
    Public MustOverride Function CodeTableEntryDescription(ByVal tableID As Integer, ByVal value As Integer, Optional ByVal ReturnShortDesc As Boolean = False, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal Context As eContext = eContext.Unknown) As String

    ''' <summary>
    ''' Decodes a code table descriptions code table value
    ''' doesn't care if a code is active or not
    ''' works across multiple codes with the same value in a table
    '''  (one for add and one for edit)
    ''' </summary>
    ''' <param name="tableID">eCodeTableIDs enumerator - The codetable to query</param>
    ''' <param name="value">String - A coresponding description in the code table</param>
    ''' <returns>integer - The value associated to the description from BBPS</returns>
    Public MustOverride Function CodeTableEntryValue(ByVal tableID As eCodeTableIds, ByVal value As String, Optional ByVal UseShortDesc As Boolean = False, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal Context As eContext = eContext.Unknown) As Integer
    ''' <summary>
    ''' Reverse lookup from description to value; UseShortDesc picks which description is matched.
    ''' </summary>
    Public MustOverride Function CodeTableEntryValue(ByVal tableID As Integer, ByVal value As String, Optional ByVal UseShortDesc As Boolean = False, Optional ByVal System As ESystems = ESystems.eCRM, Optional ByVal Context As eContext = eContext.Unknown) As Integer


#End Region

#End Region ' Public Methods

  End Class
End Namespace
