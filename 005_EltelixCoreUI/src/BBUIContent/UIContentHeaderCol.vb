' Holds a fixed snapshot of UIContentHeaderInfo entries, copied from a source collection at
' construction and read by index. Every ICollection member forwards to the inner ArrayList, and no
' method adds or removes items afterwards.
Imports System
Imports System.Collections

Imports Eltelix.CoreUI.Controls

Namespace BBUIContent

	Public Class UIContentHeaderCol

#Region " Implemented Interfaces "
		Implements ICollection

#Region " Public Interfaces "

#Region " Implemented Interfaces "
		Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
			mArrayList.CopyTo(array, index)
		End Sub

		Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
			Get
				Return mArrayList.Count
			End Get
		End Property

		Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return mArrayList.GetEnumerator()
		End Function

		Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
			Get
				Return mArrayList.IsSynchronized
			End Get
		End Property

		Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
			Get
				Return mArrayList.SyncRoot
			End Get
		End Property

#End Region

#End Region

#End Region

#Region " Member Variables "

		Private mArrayList As ArrayList
#End Region

#Region " Construction and Initialization "
		''' <summary>
		''' ArrayList copies the source elements, so later changes to the source collection do not
		''' appear here.
		''' </summary>
		Public Sub New(ByVal SourceList As System.Collections.ICollection)
			mArrayList = New ArrayList(SourceList)
		End Sub
#End Region

#Region " Public Properties "
		Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As UIContentHeaderInfo
			Get
				' Throws an InvalidCastException if the source held something other than a
				' UIContentHeaderInfo at that index.
				Return CType(mArrayList.Item(index), UIContentHeaderInfo)
			End Get
		End Property
#End Region

#Region " Public Methods "
		''' <summary>
		''' UIContentHeaderInfo does not override Equals, so Contains and IndexOf match the same
		''' instance, not an object with equal fields.
		''' </summary>
		Public Function Contains(ByVal info As UIContentHeaderInfo) As Boolean
			Return mArrayList.Contains(info)
		End Function

		Public Function IndexOf(ByVal info As UIContentHeaderInfo) As Integer
			Return mArrayList.IndexOf(info)
		End Function
#End Region
	End Class

End Namespace
