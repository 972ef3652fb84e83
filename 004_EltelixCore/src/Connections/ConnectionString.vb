' Builds a semicolon-separated connection string from a data source, user name, password and extra
' parameters held in plain properties. ToString appends each part in that fixed order, and only
' when its text is non-empty. The class is MustInherit, so a derived type supplies the concrete
' instance.
Option Explicit On
Option Strict On
Imports System.Text

Namespace Connections


	Public MustInherit Class ConnectionString

		'Property Variables
		Private _UserName As String
		Private _Password As String
		Private _dataSource As String
		Private _additionalParams As String

		Public Sub New()
		End Sub


#Region "Public Properties"
		Public Property DataSource() As String
			Get
				Return Me._dataSource
			End Get
			Set(ByVal Value As String)
				Me._dataSource = Value
			End Set
		End Property
		Public Property AdditionalParams() As String
			Get
				Return Me._additionalParams
			End Get
			Set(ByVal Value As String)
				Me._additionalParams = Value
			End Set
		End Property


		Public Property UserName() As String
			Get
				Return Me._UserName
			End Get
			Set(ByVal Value As String)
				Me._UserName = Value
			End Set
		End Property

		Public Property Password() As String
			Get
				Return Me._Password
			End Get
			Set(ByVal Value As String)
				Me._Password = Value
			End Set
		End Property


#End Region
		'Overiddes
		Public Overrides Function ToString() As String
			Dim oBuilder As New System.Text.StringBuilder


			' Len returns 0 for Nothing, so unset fields are skipped rather than throwing; with
			' only DataSource set to "srv" the result is "data source=srv;".
			If Len(Me._dataSource) > 0 Then
				oBuilder.Append("data source=")
				oBuilder.Append(Me.DataSource)
				oBuilder.Append(";")
			End If


			If Len(Me._UserName) > 0 Then
				oBuilder.Append("User ID=")
				oBuilder.Append(Me._UserName)
				oBuilder.Append(";")
			End If

			If Len(Me._Password) > 0 Then
				oBuilder.Append("Password=")
				oBuilder.Append(Me._Password)
				oBuilder.Append(";")
			End If

			If Len(Me._additionalParams) > 0 Then
				oBuilder.Append(Me._additionalParams)
				' The check trims first, so "Pooling=false; " gets no extra semicolon, while
				' "Pooling=false" becomes "Pooling=false;".
				If Not Me._additionalParams.Trim.EndsWith(";") Then
					'if no ending semicolon then append one:
					oBuilder.Append(";")
				End If
			End If


			Return oBuilder.ToString
		End Function

	End Class

End Namespace
