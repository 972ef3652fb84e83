Option Explicit On
Option Strict On
Imports System
Imports System.Collections

Namespace Collections

	''' <summary>An ordered Hashtable. Provides the whole functionality of 
	''' a hashtable with an order based on the order of adition.</summary>
	Public Class OrderedHash
		Implements System.Collections.ICollection

		''' <summary>
		''' _Hash maps key to value; _Keys and _List hold keys and values in order of addition.
		''' Position i in _Keys and position i in _List belong to the same pair, and every change
		''' must keep the three in step. Changing List directly from outside bypasses _Hash and
		''' _Keys.
		''' </summary>
		Private _List As ArrayList
		''' <summary>The list containing the values.</summary>
		Public ReadOnly Property List() As ArrayList
			Get
				Return _List
			End Get
		End Property

		''' <summary>Checks for the existance of a value in the collection</summary>
		''' <param name="value">the value to look for</param>
		''' <returns>a boolean whether a value is in the collection.</returns>
		Public Function Contains(ByVal value As Object) As Boolean
			' Searches values, not keys, with a linear scan using Equals.
			Return _List.Contains(value)
		End Function

		''' <summary>Checks for the existance of a key in the collection</summary>
		''' <param name="Key">the key to look for</param>
		''' <returns>a boolean whether a Key is in the collection.</returns>
		Public Function ContainsKey(ByVal Key As String) As Boolean
			' Hashtable lookup. A Nothing key throws ArgumentNullException.
			Return _Hash.ContainsKey(Key)
		End Function

		''' <summary>Removes all items from the collection</summary>
		Public Overridable Sub Clear()
			_List.Clear()
			_Hash.Clear()
			_Keys.Clear()
		End Sub

		''' <summary>Adds a pair of Key/Value to the Collection</summary>
		''' <param name="Key">The Key, nothing else.</param> 
		''' <param name="Value">The value</param>
		Public Overridable Sub Add(ByVal Key As String, ByVal Value As Object)
			'adds the item locally
			_Hash.Add(Key, Value)
			' The lists are appended only after _Hash.Add has succeeded, so a duplicate or Nothing
			' key throws before either list changes.
			_Keys.Add(Key)
			_List.Add(Value)
		End Sub

		''' <summary>Removes a pair of Key/Value from the Collection</summary>
		''' <param name="Key">The Key, nothing else</param>
		Public Overridable Sub Remove(ByVal Key As String)
			Dim iPos As Integer = _Keys.IndexOf(Key)
			If iPos >= 0 Then _List.RemoveAt(iPos)
			_Keys.Remove(Key)
			_Hash.Remove(Key)
		End Sub

		''' <summary>Removes a pair of Key/Value from the Collection</summary>
		''' <param name="index">The index in the collection to be removed</param>
		Public Overridable Sub Remove(ByVal index As Integer)
			'gets the key based on the position
			Dim Key As String = Me.KeyAt(index)
			'removes the item using the key
			_Hash.Remove(Key)
			'removes from list and keys by position
			_List.RemoveAt(index)
			' Both lists are cut at the same position to stay aligned. An index past the end
			' throws in KeyAt. A negative index makes KeyAt return Nothing, so _Hash.Remove
			' throws. In both cases nothing has been removed yet.
			_Keys.RemoveAt(index)
		End Sub

		''' <summary>Removes a Value from the Collection</summary>
		''' <param name="Value">The value in the collection to be removed</param>
		Public Overridable Sub Remove(ByVal Value As Object)
			' A String argument binds to the key overload and an Integer to the index overload, so
			' only other types reach this one. A value not found gives IndexOf -1, which fails in
			' the index overload.
			Remove(_List.IndexOf(Value))
		End Sub

		''' <summary>Gets the value of a given Key</summary>
		''' <param name="Key">The Key, nothing else</param>
		''' <returns>The object to get</returns>
		Public Overridable Function Item(ByVal Key As String) As Object
			' A missing key returns Nothing rather than throwing.
			Return _Hash.Item(Key)
		End Function

		''' <summary>Replaces the value of a specific Key if it exist, otherwise add the Key with the value.</summary>
		''' <param name="Key">The Key, nothing else</param>
		''' <param name="newValue">The new value for the Key</param>
		Public Sub ReplaceItem(ByVal Key As String, ByVal newValue As Object)
			If Me.ContainsKey(Key) Then
				_Hash.Item(Key) = newValue
				' The pair keeps its original position; only the value changes in _Hash and _List.
				_List.Item(_Keys.IndexOf(Key)) = newValue
			Else
				Me.Add(Key, newValue)
			End If
		End Sub

		''' <summary>Gets the value at a given position in the Collection.</summary>
		''' <param name="index">The position of the value to get.</param>
		''' <returns>The object to get.</returns>
		Public Overridable Function Item(ByVal index As Int32) As Object
			' An index outside 0 to Count - 1 throws ArgumentOutOfRangeException.
			Return _List(index)
		End Function

		Private _Keys As ArrayList
		''' <summary>List of the Keys.</summary>
		Friend ReadOnly Property Keys() As ArrayList
			Get
				Return _Keys
			End Get
		End Property

		Private _Hash As Hashtable
		''' <summary>Gets the Key of a given Value, can be more than one key</summary>
		''' <param name="Value">The value to get the Key from.</param>
		Public Function KeyOf(ByVal Value As Object) As String
			' Returns the key of the first equal value. A value not present gives index -1 and so
			' returns Nothing.
			Return Me.KeyAt(_List.IndexOf(Value))
		End Function

		''' <summary>Gets the Key at a given position</summary>
		''' <param name="index">The position to get the Key from.</param>
		Public Function KeyAt(ByVal index As Integer) As String
			' A negative index falls through and returns Nothing. An index at or past Count
			' throws.
			If index >= 0 Then
				Return CType(_Keys(index), String)
			End If
		End Function

		''' <summary>Copys the values to a given Array starting from the position of index.</summary>
		''' <param name="array">The Array to copy the collection values to.</param>
		''' <param name="index">The element on the collection to start the copy.</param>
		Public Sub CopyTo(ByVal array As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
			' Copies values only; keys are not copied.
			_List.CopyTo(array, index)
		End Sub

		'''<summary>Number of elements (key/value pairs) in the collection</summary>
		Public ReadOnly Property Count() As Int32 Implements System.Collections.ICollection.Count
			Get
				Return _List.Count
			End Get
		End Property

		''' <summary>Gets a IEnumerator to iterate throug the values.</summary>
		''' <returns>IEnumerator to iterate throug the values.</returns>
		''' <remarks>This method calls the GetEnumerator of the internal ArrayList</remarks>
		Function GetEnumerator() As IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			Return _List.GetEnumerator
		End Function

		'''<summary>True if the collection is synchronized.</summary>
		ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
			Get
				Return _List.IsSynchronized
			End Get
		End Property

		'''<summary>An object for synchronizing access</summary>  
		ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
			Get
				Return _List.SyncRoot
			End Get
		End Property

		''' <summary>Class Constructor.</summary>
		Public Sub New()
			' 10 is only the starting capacity; all three stores grow as needed.
			Me.New(10)
		End Sub

		''' <summary>Class Constructor.</summary>
		''' <param name="capacity">the default capacity.</param>
		Public Sub New(ByVal capacity As Integer)
			_Hash = New Hashtable(capacity)
			_List = New ArrayList(capacity)
			_Keys = New ArrayList(capacity)
		End Sub

	End Class

	''' <summary>Provides a collection-safe loop enumerator for BBCollection() </summary>
	Public NotInheritable Class BBCollectionEnumerator
		Implements System.Collections.IEnumerator

		''' <summary>
		''' Returns the hash values in the order of the key list. It holds the live table and list,
		''' not copies, so changes made during a loop show up in it.
		''' </summary>
		Private miCurrent As Integer
		Private moHashtable As Hashtable
		Private moList As ArrayList

		Public Sub New(ByVal Hashtable As Hashtable, ByVal ArrayList As ArrayList)
			moHashtable = Hashtable
			moList = ArrayList
			Me.Reset()
		End Sub

		Public Sub Reset() Implements System.Collections.IEnumerator.Reset
			' -1 places the enumerator before the first item, so the first MoveNext lands on
			' position 0.
			miCurrent = -1
		End Sub			'IEnumerator::Reset

		Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
			Get
				Try
					Return moHashtable.Item(moList.Item(miCurrent))
				Catch
					' Current before the first MoveNext, or after the end, fails on the list
					' index. That failure is reported as InvalidOperationException.
					Throw (New InvalidOperationException())
				End Try
			End Get
		End Property			'IEnumerator::Current

		Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
			miCurrent += 1
			' The end is measured by the hashtable count, which matches the key list as long as
			' the two stay aligned.
			Return (miCurrent < moHashtable.Count)
		End Function 'IEnumerator::MoveNext

	End Class

	''' <summary>Provides collection interchangeable ability for objects that must support both one and zero based indexing.</summary>
	<Serializable()> _
	Public NotInheritable Class BBCollection
		Inherits Serialization.BBSerializableObject
		Implements System.Collections.ICollection
		Implements System.Collections.IList
		Implements System.Collections.IEnumerable

		Private Const sINVALID_INDEX As String = "Collection index must be in the range 1 to the size of the collection."
		Private Const sBEFORE_AND_AFTER As String = "'Before' and 'After' arguments cannot be combined."
		Private Const sDUPLICATE_KEY As String = "Add failed. Duplicate key value supplied."
		Private Const sKEY_NOT_FOUND As String = "Key not found in collection."
		Private Const sINDEX_NOT_FOUND As String = "The index specified is not a member of this collection."
		Private Const sINDEX_INVALID_VALUE As String = "Argument 'Index' is not a valid value."
		Private Const sARRAY_SIZE_ERROR As String = "The array specified is not large enough to accommodate the contents of this collection."
		Private Const sCAST_ERROR As String = "Cannot cast to array."

		''' <summary>
		''' moHashtable maps key to item, and msKeyList gives the order. Internal positions are
		''' always zero-based; mbOneBased affects only the indexes callers pass in or get back.
		''' </summary>
		Private moHashtable As Hashtable
		Private msKeyList As ArrayList
		Private mbOneBased As Boolean

		Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
			MyBase.New(info, context)
		End Sub

		''' <summary>Desiginated Constructor. The constructors should be the same as a standard array</summary>
		''' <param name="OneBased">Is the collection one or zero based?</param>
		Public Sub New(Optional ByVal OneBased As Boolean = False)
			msKeyList = New ArrayList
			moHashtable = New Hashtable
			mbOneBased = OneBased
		End Sub

		''' <summary>Returns True if the specified index is valid</summary>
		Private Function IndexCheck(ByVal iIndex As Integer) As Boolean
			' Validates a caller's index before adjustment. With 3 items, one-based accepts 1 to 3
			' and zero-based accepts 0 to 2.
			If mbOneBased Then
				If iIndex > 0 AndAlso iIndex <= msKeyList.Count Then
					Return True
				Else
					Return False
				End If
			Else
				If iIndex >= 0 AndAlso iIndex < msKeyList.Count Then
					Return True
				Else
					Return False
				End If
			End If
		End Function

		''' <summary>Adjusts an index value for OneBased</summary>
		Private Function AdjustIndex(ByVal iIndex As Integer) As Integer
			If mbOneBased Then
				' Converts a one-based index to an internal position. For example, 1 becomes 0.
				Return CInt(iIndex - 1)
			Else
				Return CInt(iIndex)
			End If
		End Function

		''' <summary>Adds an item to the array. If Before and After arguments are both null then the item is added to the
		''' end of the array. If Key is null the hash value of the item is used as the key</summary>
		''' <param name="Item">The item to be added</param>
		''' <param name="Key">The key for the item (unique)</param>
		''' <param name="Before">The item is to be placed before the indexed item (key may be used for Before also)</param>
		''' <param name="After">The item is to be placed after the indexed item (key may be used for After also)</param>
		Public Sub Add(ByVal Item As Object, Optional ByVal Key As String = Nothing, Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
			Dim iIndex As Integer

			If Not Before Is Nothing And Not After Is Nothing Then
				' Only one of Before and After may be given.
				Throw New System.ArgumentException(sBEFORE_AND_AFTER)
			End If

			If Not Key Is Nothing Then
				If moHashtable.ContainsKey(Key) Then
					Throw New System.ArgumentException(sDUPLICATE_KEY)
				End If
			Else
				' With no key, the hash code of the item becomes the key. If that string is
				' already a key, moHashtable.Add throws. A Nothing item throws here.
				Key = (CStr(Item.GetHashCode))
			End If

			If Before Is Nothing And After Is Nothing Then
				moHashtable.Add(Key, Item)
				msKeyList.Add(Key)
			Else
				If After Is Nothing Then
					If TypeOf (Before) Is String Then
						' A Before key that is not found gives -1, and Insert throws.
						iIndex = msKeyList.IndexOf(Before)
					ElseIf TypeOf (Before) Is Int32 Then
						If mbOneBased Then
							' Before=2 in one-based mode means internal position 1; the item there
							' moves back one place.
							iIndex = CType(Before, Int32) - 1
						Else
							iIndex = CType(Before, Int32)
						End If
					Else
						Throw New InvalidCastException("Cast from type '" & Before.GetType.ToString & "' to type " & GetType(Int32).ToString & "' is invalid.")
					End If
				ElseIf Before Is Nothing Then
					If TypeOf (After) Is String Then
						' A key that is not found gives -1 + 1 = 0, so the item is inserted first.
						iIndex = msKeyList.IndexOf(After) + 1
					ElseIf TypeOf (After) Is Int32 Then
						If mbOneBased Then
							' One-based After=2 means internal position 2, just behind item 2.
							' Zero-based After=2 means position 3.
							iIndex = CType(After, Int32)
						Else
							iIndex = CType(After, Int32) + 1
						End If
					Else
						Throw New InvalidCastException("Cast from type '" & After.GetType.ToString & "' to type " & GetType(Int32).ToString & "' is invalid.")
					End If
				End If

				If moHashtable.ContainsKey(Key) Then Throw New System.ArgumentException(sDUPLICATE_KEY)
				msKeyList.Insert(iIndex, Key)
				moHashtable.Add(Key, Item)
			End If
		End Sub

		''' <summary>Removes an item from the array at the indexed position</summary>
		''' <param name="Index">The numerical index of the item to remove</param>
		Public Sub Remove(ByVal Index As Integer)
			Dim iIndex As Integer

			' The adjusted index is used only after IndexCheck accepts the caller's original
			' value.
			iIndex = AdjustIndex(Index)
			If IndexCheck(Index) Then
				moHashtable.Remove(msKeyList.Item(iIndex))
				msKeyList.RemoveAt(iIndex)
			Else
				Throw New ArgumentException(sINVALID_INDEX)
			End If
		End Sub

		''' <summary>Removes an item from the array at the keyed position</summary>
		''' <param name="Key">The string key of the item to remove</param>
		Public Sub Remove(ByVal Key As String)
			If msKeyList.Contains(Key) Then
				Dim iIndex As Integer = msKeyList.IndexOf(Key)
				moHashtable.Remove(msKeyList.Item(iIndex))
				msKeyList.RemoveAt(iIndex)
			Else
				Throw New System.ArgumentException(sKEY_NOT_FOUND)
			End If
		End Sub

		''' <summary>Retrieves an item from the specified index number</summary>
		''' <param name="Index">The index of the item</param>
		Default ReadOnly Property Item(ByVal Index As Integer) As Object
			Get
				If IndexCheck(Index) Then
					Dim iIndex As Integer = AdjustIndex(Index)
					Return moHashtable.Item(msKeyList.Item(iIndex))
				Else
					Throw New ArgumentException(sINVALID_INDEX)
				End If
			End Get
		End Property

		''' <summary>Retrieves an item from the specified keys</summary>
		''' <param name="Index">The number of the key or the key string</param>
		Public Default ReadOnly Property Item(ByVal Index As Object) As Object
			Get
				' Strings and Chars are always keys and are never parsed as numbers. "5" looks up
				' the key "5", which may exist because automatic keys are hash-code strings.
				' Integer arguments bind to the Integer overload; this one serves arguments typed
				' as Object.
				If TypeOf (Index) Is String OrElse TypeOf Index Is Char Then
					Dim sIndex As String = Index.ToString
					If msKeyList.Contains(sIndex) Then
						Return moHashtable.Item(sIndex)
					Else
						Throw New System.ArgumentException(sINDEX_NOT_FOUND)
					End If
				Else
					Dim iIndex As Integer

					Try
						' CInt rounds fractions, so 2.5 becomes 2. Any failure, including the
						' range throw just below, is reported as the same ArgumentException.
						iIndex = CInt(Index)
						If IndexCheck(iIndex) Then
							'Array uses key array for this as well for efficiency
							iIndex = AdjustIndex(iIndex)
							Return moHashtable.Item(msKeyList.Item(iIndex))
						Else
							Throw New System.ArgumentException(sINDEX_INVALID_VALUE)
						End If
					Catch
						Throw New System.ArgumentException(sINDEX_INVALID_VALUE)
					End Try
				End If
			End Get
		End Property

		''' <summary>Returns an enumerator suitable for a For Each loop</summary>
		Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
			' The enumerator reads the live table and key list.
			Return New BBCollectionEnumerator(moHashtable, msKeyList)
		End Function

		''' <returns>An object for synchronizing access</returns>
		Private ReadOnly Property System_Collections_ICollection_SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
			Get
				Return moHashtable.SyncRoot
			End Get
		End Property

		''' <returns>True if access is synchronized (thread-safe); otherwise, false.</returns>
		Private ReadOnly Property System_Collections_ICollection_IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
			Get
				Return moHashtable.IsSynchronized
			End Get
		End Property

		''' <returns>The number of items in the collection</returns>
		Public ReadOnly Property Count() As Int32 Implements System.Collections.ICollection.Count
			Get
				Return moHashtable.Count
			End Get
		End Property

		''' <summary>Copies the collection to a one-dimensional array, starting at the specified index
		''' of the array.</summary>
		''' <param name="array">An otherwise uninitialized one-dimensional array that acts as
		''' the destination of the elements copied from the collection</param>
		''' <param name="index">The zero-based index in the target array at which copying will begin</param>
		Private Sub System_Collections_ICollection_CopyTo(ByVal array As System.Array, ByVal index As Int32) Implements System.Collections.ICollection.CopyTo
			Dim iP As Integer
			Dim iTo As Integer = index

			Try
				' GetUpperBound(0) - index + 1 is the number of free slots. For example, a
				' length-5 array with index 2 has 3 slots. Every failure in this block, including
				' this size check, ends as InvalidCastException.
				If (array.GetUpperBound(0) - index + 1) < moHashtable.Count Then Throw New IndexOutOfRangeException(sARRAY_SIZE_ERROR)
				For iP = 0 To msKeyList.Count - 1 Step 1
					array.SetValue(moHashtable.Item(msKeyList.Item(iP)), iTo)
					iTo += 1
				Next
			Catch
				Throw New InvalidCastException(sCAST_ERROR)
			End Try
		End Sub

		''' <summary>Adds an item to the end of the collection</summary>
		Private Function System_Collections_IList_Add(ByVal value As Object) As Integer Implements System.Collections.IList.Add
			Add(value)
			If mbOneBased Then Return msKeyList.Count
			Return msKeyList.Count - 1
		End Function

		''' <summary>Removes all items from the collection</summary>
		Private Sub System_Collections_IList_Clear() Implements System.Collections.IList.Clear
			moHashtable.Clear()
			msKeyList.Clear()
		End Sub

		''' <summary>Determines whether an item is present in the collection</summary>
		''' <param name="value">The item to search for</param>
		''' <returns>True if the item exists, else False</returns>
		Public Function Contains(ByVal value As Object) As Boolean Implements System.Collections.IList.Contains
			' Searches the stored items using Equals.
			Return moHashtable.ContainsValue(value)
		End Function

		''' <summary>Returns the index position of the specified item</summary>
		''' <param name="value">The item to search for</param>
		''' <returns>The index position of the item</returns>
		Private Function System_Collections_IList_IndexOf(ByVal value As Object) As Integer Implements System.Collections.IList.IndexOf
			' Searches the stored items in order. An item that is not found returns -1.
			Dim iP As Integer
			For iP = 0 To msKeyList.Count - 1
				If Object.Equals(moHashtable.Item(msKeyList.Item(iP)), value) Then
					If mbOneBased Then Return iP + 1
					Return iP
				End If
			Next
			Return -1
		End Function

		''' <summary>Inserts an item at the specified position</summary>
		''' <param name="index">The index position of the item to be inserted</param>
		''' <param name="value">The value to be inserted</param>
		Private Sub System_Collections_IList_Insert(ByVal index As Integer, ByVal value As Object) Implements System.Collections.IList.Insert
			Add(value, , index)
		End Sub

		''' <summary>Removes the item at the specified position</summary>
		''' <param name="index">The index position of the item to remove</param>
		Private Sub System_Collections_IList_RemoveAt(ByVal index As Integer) Implements System.Collections.IList.RemoveAt
			Remove(index)
		End Sub

		''' <summary>Remove a particular item from the collection</summary>
		''' <param name="value">The item to remove</param>
		Private Sub System_Collections_IList_Remove(ByVal value As Object) Implements System.Collections.IList.Remove
			' Removes the first stored item equal to value; an item that is not found is ignored.
			Dim iIndex As Integer = System_Collections_IList_IndexOf(value)
			If iIndex <> -1 Then Remove(iIndex)
		End Sub

		''' <summary>Determines if the collection is fixed size</summary>
		''' <returns>True if fixed size</returns>
		Private ReadOnly Property System_Collections_IList_IsFixedSize() As Boolean Implements System.Collections.IList.IsFixedSize
			Get
				' A Hashtable created by this class is neither fixed size nor read-only.
				Return moHashtable.IsFixedSize
			End Get
		End Property

		''' <summary>Determines if the collection is readonly</summary>
		''' <returns>True if the collection is readonly</returns>
		Private ReadOnly Property System_Collections_IList_IsReadOnly() As Boolean Implements System.Collections.IList.IsReadOnly
			Get
				Return moHashtable.IsReadOnly
			End Get
		End Property

		''' <summary>Retrieves or assigns an item in the collection at the specified index</summary>
		Private Property System_Collections_IList_Item(ByVal index As Integer) As Object Implements System.Collections.IList.Item
			Get
				' Only the index adjustment is applied here, without IndexCheck; an out-of-range
				' index throws from ArrayList. The setter replaces the item under its existing key
				' and leaves the order unchanged.
				Return moHashtable.Item(CStr(msKeyList.Item(AdjustIndex(index))))
			End Get
			Set(ByVal Value As Object)
				moHashtable.Item(CStr(msKeyList.Item(AdjustIndex(index)))) = Value
			End Set
		End Property

		''' <returns>A collection containing the keys</returns>
		Public ReadOnly Property Keys() As ICollection
			Get
				' Returns a read-only view of the keys in the order of msKeyList.
				Return ArrayList.ReadOnly(msKeyList)
			End Get
		End Property
	End Class
End Namespace
