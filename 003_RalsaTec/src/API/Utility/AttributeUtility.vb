Imports System.Web.UI.WebControls
Imports RalsaTec.Interfaces
Imports RalsaTec.API.DataObjects

Namespace API.Utility
  ''' <summary>
  ''' Abstract attribute helpers. Per the remarks on LoadListWithAttributes, list attributes take
  ''' several delimited values, while Text and date attributes match by prefix and ignore the
  ''' delimiter.
  ''' </summary>
  Public MustInherit Class AttributeUtility

#Region " Public Methods "

#Region " Attributes "

    ''' <summary>
    ''' Loads a list control with attribute values in BBPS
    ''' </summary>
    ''' <param name="oListControl">A listcontrol (ListBox, Dropdoenlist, ...)- The control to load up</param>
    ''' <param name="attrType">AttributeRecordType - The type of attribute to load</param>
    ''' <param name="dataType">EFieldDataTypes - The BBPS dataytpe for the search.</param>
    ''' <param name="selectedValues">String - A list of selected values to pre select in the listbox.</param>
    ''' <param name="BlankItem">EListBlankItem - Determines how to show a blank option at the top of the list</param>
    ''' <param name="sSelectedItemsDelim">Strng - The delimiter used to seperate the values in selectedValues</param>
    ''' <remarks>
    ''' Notes on usage:
    ''' <para>
    ''' *	This method Currently only works with List Attributes OR 
    ''' *	For YesNo attributes you can have one selected value (1 or 0) or blank to include both.
    '''</para><para>
    ''' *	For Text or BBDate attributes, the values act as a "Starts With" look up (Textvalue Like "someval%") 
    ''' *	and don't support the delimiter.
    ''' </para>
    ''' </remarks>
    Public MustOverride Sub LoadListWithAttributes(ByVal oListControl As ListControl, ByVal attrType As EAttributeRecordTypes, ByVal dataType As EFieldDataTypes, ByVal selectedValues As String, ByVal BlankItem As EListBlankItem, Optional ByVal sSelectedItemsDelim As String = ";")

    ''' <summary>
    ''' Returns a list of Attributes for the given attribute type
    ''' </summary>
    ''' <param name="attrType"></param>
    ''' <returns></returns>
    Public MustOverride Function Attributes(ByVal attrType As EAttributeRecordTypes) As Collections.Generic.List(Of DataObjects.AttributeItem)

    ''' <summary>
    '''   Gets a specific attribute item from a native attribute type
    ''' </summary>
    Public MustOverride Function AttributeItem(ByVal attrType As EAttributeRecordTypes, ByVal AttributeTypeID As Integer) As DataObjects.AttributeItem

#End Region ' Attributes

#End Region 'Public Methods

  End Class
End Namespace
