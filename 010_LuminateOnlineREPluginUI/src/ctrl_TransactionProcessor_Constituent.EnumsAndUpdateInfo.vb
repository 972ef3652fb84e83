#Region " Imports "

Imports Eltelix.PIA.RE7.GiftData
Imports Eltelix.PIA.RE7.ConstitUI
Imports Eltelix.PIA.RE7.RELibUI
Imports Eltelix.PIA.RE7.DefaultsUI7
Imports Eltelix.PIA.RE7.BBInterfaces
Imports Eltelix.PIA.RE7.SuperData7_2
Imports Eltelix.PIA.RE7.DefaultsData7
Imports Eltelix.PIA.RE7.ExportData
Imports Eltelix.PIA.RE7.REAPI

Imports Eltelix.CoreUI
Imports Eltelix.OpenAPI.Proxy.V1_0
Imports Eltelix.WebServices.Adapter.RE

#End Region

''' <summary>
''' This plugin will use the Luminate Online Web Services to add or update constituent records
''' </summary>
Partial Public Class ctrl_TransactionProcessor_Constituent
	Inherits System.Windows.Forms.UserControl
	Implements Eltelix.PIA.RE7.BBInterfaces.IBBMoveServer

#Region " Setup "

	''' <summary>
	''' An Enum to list the options the user can choose when processing this type of record.
	''' </summary>
	Friend Enum EProcessingOptions
		''' <summary>
		''' Values run from All = 0 up to BypassGridUpdate = 7.
		''' </summary>
		All = 0
		AllConstituent
		Spouse
		Attributes
		Biographical
		PrimaryAddress
		PrimaryBusiness
		BypassGridUpdate
	End Enum

	''' <summary>
	''' An Enum to list the columns in the datagridview
	''' </summary>
	Private Enum EGridColumns
		''' <summary>
		''' Columns are numbered from 1, not 0, so the members run 1 to 9 (AttributeTypeID = 9).
		''' </summary>
		ProcessCheckBox = 1
		FieldCaption
		ChangedToValue
		SystemValue
		UserAction
		SearchField
		GridRowID
		GridRowCategory
		AttributeTypeID
		SourceColumn = GridRowID
	End Enum

	''' <summary>
	''' An enum to specify the grid column numbers on the matching form
	''' </summary>
	Private Enum EMatchingGridColumns
		''' <summary>
		''' Numbered from 1, giving FullName = 1, Address = 2, RERecordID = 3.
		''' </summary>
		FullName = 1
		Address
		RERecordID
	End Enum

	''' <summary>
	''' This enum tells the mover what type of attribute it is currently working with.
	''' </summary>
	Private Enum EAttributeServerType
		Constituent = 0
		EConstituent = Constituent
	End Enum

	''' <summary>
	''' Holds the information for one field that may be updated.
	''' </summary>
	Partial Private Class UpdateInfo
		''' <summary>
		''' Starts as an empty string, while the other text fields start as Nothing.
		''' </summary>
		Friend MIVOTRAChangedFromValue As String = ""

		Friend Property SystemCurrentValue() As String
			Get
				Return _SystemCurrentValue
			End Get
			Set(ByVal value As String)
				_SystemCurrentValue = value
			End Set
		End Property

		Friend Property MIVOTRAChangedToValue() As String
			Get
				Return _MIVOTRAChangedToValue
			End Get
			Set(ByVal value As String)
				_MIVOTRAChangedToValue = value
			End Set
		End Property

		Friend Sub New()
		End Sub

		Friend Sub New(ByVal sCaption As String, ByVal iGridRow As Integer, ByVal iGridRowCategory As Integer)
			Caption = sCaption
			' CType does not check the integer against the enum, so any row number is stored
			' even if no member matches it.
			MIVOTRAFieldID = CType(iGridRow, ConstituentDataProvider.EConstituentFieldsDorrivo)
			' The category is kept as its decimal text, so 3 becomes "3".
			MIVOTRAFieldCategory = CStr(iGridRowCategory)
		End Sub

		Friend Sub New(ByVal sCaption As String, ByVal iGridRow As Integer, ByVal iGridRowCategory As Integer, ByVal oAttributeData As Eltelix.WebServices.Adapter.RE.LO.Data.AttributeData)
			Caption = sCaption
			MIVOTRAFieldID = CType(iGridRow, ConstituentDataProvider.EConstituentFieldsDorrivo)
			MIVOTRAFieldCategory = CStr(iGridRowCategory)
			MIVOTRAAttribute = oAttributeData
		End Sub
	End Class

#End Region

#Region "Luminate Move Functions"

#End Region

#Region "Move Server Interface"


	''' <summary>
	''' This will get used by the processing form when the user clicks unlink.
	''' </summary>
	Private Sub Unlink(ByVal ID1 As Integer, ByVal ID2 As Integer, ByVal ConvioFirst As Boolean, ByVal Progress As OpenApiProgress)
		Progress.ShowProgress( _
			Sub(onStatusChange As OpenApiProgress.StatusChangeCallback, onStatusComplete As OpenApiProgress.StatusCompleteCallback)
				onStatusChange("Unlinking in Luminate Online...")

				' OpenAPI Function UnlinkConstituent
				Dim Request As New Eltelix.OpenAPI.Proxy.V1_0.DTO.UnlinkConstituentRequest()
				' ID1 goes out as ConvioId when ConvioFirst is set, otherwise as MemberId; ID2 takes the other.
				Request.MemberId = CStr(If(ConvioFirst, ID2, ID1))
				Request.ConvioId = CStr(If(ConvioFirst, ID1, ID2))
				Dim Response As Eltelix.OpenAPI.Proxy.V1_0.DTO.UnlinkConstituentResponse = _
			  Eltelix.OpenAPI.Proxy.V1_0.Force.UnlinkConstituent.GetResponse(Plugin.Options.ConvioAPIURL, Plugin.Options.ConvioAPIKey, Plugin.Options.ConvioAPIUsername, Plugin.Options.ConvioAPIPassword, Request)

				' Failure means no response at all, or a result that is present and false. A
				' response without a specified result counts as success, and success reports
				' nothing back through onStatusComplete.
				If Response Is Nothing OrElse (Response.ResultSpecified AndAlso Response.Result = False) Then
					' The service's own message is shown when there is one. A false result
					' with no message gets the generic connection text, like a missing
					' response.
					If Response IsNot Nothing AndAlso Not String.IsNullOrEmpty(Response.ErrorMessage) Then
						onStatusComplete("Unlink error, Luminate Online responded with the following error:" & vbNewLine & Response.ErrorMessage, False)
					Else
						onStatusComplete("Connection to Luminate Online could not be established. If the problem persists, contact your system administrator.", False)
					End If
				End If
			End Sub)
	End Sub


#End Region

End Class
