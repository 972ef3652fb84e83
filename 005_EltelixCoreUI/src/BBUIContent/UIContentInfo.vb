' Describes one available piece of UI content: its type, caption, descriptions, image key, and the
' provider and IDs that produced it. The file also declares the provider interface, which lists
' such descriptions by category and creates controls from them. A provider returns
' UIContentHeaderInfo entries in a UIContentHeaderCol, and a chosen entry is passed back to
' CreateUIContent or ReplaceUIContent. The editable text properties raise Changed when they
' change.
Imports System
Imports System.Collections

Namespace BBUIContent

#Region " Info Class for UI Header information "

	<Serializable()> _
	  Public Class UIContentHeaderInfo

		Public Delegate Sub ChangedEventHandler(ByVal sender As Object, ByVal args As EventArgs)
		Public Event Changed As ChangedEventHandler

#Region " Member Variables "

		''' <summary>
		''' Excluded from serialization, so a deserialized instance has no provider and Provider
		''' returns Nothing.
		''' </summary>
		<NonSerialized()> Private mProvider As IUIContentProvider
		Private mProviderContentID As String
		Private mType As Type
		Private mCaption As String
		Private mContentTypeDesc As String
		Private mDescription As String
		Private mInstanceID As String

		Private mImageKey As String

#End Region

#Region " Construction & Initialization "

		''' <summary>
		''' Shorter overload that passes an empty content type description to the full constructor.
		''' </summary>
		Public Sub New(ByVal Type As System.Type, _
										ByVal Caption As String, _
										ByVal Description As String, _
										ByVal ImageKey As String, _
										ByVal Provider As IUIContentProvider, _
										ByVal ProviderContentID As String, _
										ByVal InstanceID As String)
			Me.New(Type, Caption, Description, "", ImageKey, Provider, ProviderContentID, InstanceID)
		End Sub

		Public Sub New(ByVal Type As System.Type, _
						ByVal Caption As String, _
						ByVal Description As String, _
						ByVal ContentTypeDesc As String, _
						ByVal ImageKey As String, _
						ByVal Provider As IUIContentProvider, _
						ByVal ProviderContentID As String, _
						ByVal InstanceID As String)

			mProvider = Provider
			mProviderContentID = ProviderContentID
			mInstanceID = InstanceID
			mContentTypeDesc = ContentTypeDesc

			mType = Type
			mCaption = Caption
			mDescription = Description
			mImageKey = ImageKey
		End Sub

		''' <summary>
		''' Sets only the type; the text fields, IDs and provider all stay Nothing.
		''' </summary>
		Public Sub New(ByVal Type As System.Type)
			mType = Type
		End Sub
#End Region

#Region " Public Properties "

		Public ReadOnly Property Provider() As IUIContentProvider
			Get
				Return mProvider
			End Get
		End Property

		Public ReadOnly Property ProviderContentID() As String
			Get
				Return mProviderContentID
			End Get
		End Property

		Public ReadOnly Property InstanceID() As String
			Get
				Return mInstanceID
			End Get
		End Property

		Public ReadOnly Property Type() As System.Type
			Get
				Return mType
			End Get
		End Property

		Public Property Caption() As String
			Get
				Return mCaption
			End Get
			Set(ByVal Value As String)
				' While the current value is Nothing, any assignment raises Changed, even one of
				' Nothing; otherwise Changed is raised only on a real change. ContentTypeDesc and
				' Description follow the same rule.
				If mCaption Is Nothing OrElse Not mCaption.Equals(Value) Then
					mCaption = Value
					RaiseEvent Changed(Me, New EventArgs)
				End If
			End Set
		End Property

		Public Property ContentTypeDesc() As String
			Get
				Return mContentTypeDesc
			End Get
			Set(ByVal Value As String)
				If mContentTypeDesc Is Nothing OrElse Not mContentTypeDesc.Equals(Value) Then
					mContentTypeDesc = Value
					RaiseEvent Changed(Me, New EventArgs)
				End If
			End Set
		End Property

		Public Property Description() As String
			Get
				Return mDescription
			End Get
			Set(ByVal Value As String)
				If mDescription Is Nothing OrElse Not mDescription.Equals(Value) Then
					mDescription = Value
					RaiseEvent Changed(Me, New EventArgs)
				End If
			End Set
		End Property

		Public ReadOnly Property ImageKey() As String
			Get
				Return mImageKey
			End Get
		End Property

#End Region
	End Class
#End Region

#Region "IUIContentProvider"
	Public Interface IUIContentProvider

#Region " Public Interfaces "

#Region " Events "
#End Region

#Region " Methods "

		'Create content based on the info structure returned from available contents
		Function CreateUIContent(ByVal info As UIContentHeaderInfo) As Eltelix.CoreUI.Controls.BBControlBase

		'Replace a given content control with the content specified in info.
		Function ReplaceUIContent(ByVal ctlContentToReplace As Eltelix.CoreUI.Controls.BBControlBase, ByVal newinfo As UIContentHeaderInfo) As Boolean

		''' <summary>
		''' Returns the content descriptions the provider offers for one category.
		''' </summary>
		Function AvailableContentForCategory(ByVal Category As String) As UIContentHeaderCol

		Function AvailableCategories() As ArrayList

#End Region

#Region " Event Delegates "

		''' <summary>
		''' Signals that AvailableCategories may now return a different list.
		''' </summary>
		Event AvailableCategoriesChanged(ByVal sender As Object, ByVal args As EventArgs)
#End Region

#End Region

	End Interface

#End Region
End Namespace
