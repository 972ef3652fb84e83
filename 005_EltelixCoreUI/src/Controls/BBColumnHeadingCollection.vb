' Keeps column headings in an ArrayList whose order is the display order, while each heading's
' Index holds its original position and its Sequence mirrors its place in the list. InsertAt,
' Remove and SetSequence change the list and then rewrite Index and Sequence through SetSettings,
' which in BBColumnHeading calls no change hooks. Item looks columns up by original Index rather
' than by position. SaveToRegistry and RestoreFromRegistry pass each column a section built from a
' hash of the collection name, so both must be given the same name; restoring updates each
' Sequence but does not reorder the list.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Collections

Namespace Controls

    Public Class BBColumnHeadingCollection
        Implements IBBColumnHeadingCollection

#Region " Class data "

        ' Array object.
        Private mArray As New ArrayList()

#End Region


#Region " Sub New "
#End Region


#Region " Methods "

        Public Overridable Sub Clear()
            mArray.Clear()
        End Sub

        ''' <summary>
        ''' Returns the position as a boxed Integer, or -1 when the column is absent.
        ''' </summary>
        Public Function IndexOf(ByVal Column As IBBColumnHeading) As Object
            Return mArray.IndexOf(Column)
        End Function

        Public Overridable Sub Remove(ByVal Column As IBBColumnHeading)
            ' A column that is not in the list is ignored.
            Dim r As Integer = mArray.IndexOf(Column)
            If r >= 0 Then
                mArray.RemoveAt(r)

                ' Fix up the column indexes.
                Dim i As Integer
                ' Each remaining column's Sequence becomes its list position, and original indexes
                ' above the removed one drop by one so they stay contiguous. For example, removing
                ' Index 1 from Indexes 0, 1, 2 leaves Indexes 0, 1 with Sequences 0, 1.
                For Each col As IBBColumnHeading In mArray
                    If col.Index > Column.Index Then
                        col.SetSettings(col.ID, col.Name, col.Style, col.DefaultWidth, col.DefaultVisible, col.Index - 1, i)
                    Else
                        col.SetSettings(col.ID, col.Name, col.Style, col.DefaultWidth, col.DefaultVisible, col.Index, i)
                    End If
                    i += 1
                Next col
            End If
        End Sub

        ''' <summary>
        ''' Matches on original Index, not list position, and returns the first match or Nothing.
        ''' </summary>
        Public Function Item(ByVal OriginalIndex As Integer) As IBBColumnHeading
            For Each col As IBBColumnHeading In mArray
                If col.Index = OriginalIndex Then
                    Return col
                End If
            Next col

            Return Nothing
        End Function

        Public Overridable Sub InitializeColumnDefaults() Implements IBBColumnHeadingCollection.InitializeColumnDefaults
            For Each col As IBBColumnHeading In mArray
                ' Current width and visibility become the new defaults and each Sequence goes back
                ' to Index, but the list order stays as it is.
                col.SetSettings(col.ID, col.Name, col.Style, col.Width, col.Visible, col.Index, col.Index)
            Next col
        End Sub

        Public Overridable Function InsertAt(ByVal Col As IBBColumnHeading, Optional ByVal Index As Integer = -1) As IBBColumnHeading
            If Col Is Nothing Then
                Return Nothing
            End If
            If Index = -1 Then
                ' Insert it at the end.
                Index = mArray.Count
            End If

            ' A column already in the list is rejected with Nothing and nothing changes.
            Dim i As Integer = mArray.IndexOf(Col)

            ' Already exists in the collection? Error.
            If i >= 0 Then
                Return Nothing
            End If

            ' A position past the end is clamped to the end.
            Index = Math.Min(mArray.Count, Index)

            If Index = mArray.Count Then
                ' Adding to the end.
                mArray.Add(Col)
                ' An appended column gets its list position as both its original Index and its
                ' Sequence.
                Col.SetSettings(Col.ID, Col.Name, Col.Style, Col.DefaultWidth, Col.DefaultVisible, Index, Index)
            Else
                ' Inserting before some other element.
                mArray.Insert(Index, Col)

                ' Reset all indexes to the positions.
                i = 0
                ' Only sequences are renumbered here; each column keeps the original Index it had,
                ' including the inserted one.
                For Each ColHead As IBBColumnHeading In mArray
                    ColHead.SetSettings(ColHead.ID, ColHead.Name, ColHead.Style, ColHead.DefaultWidth, ColHead.DefaultVisible, ColHead.Index, i)
                    i += 1
                Next ColHead
            End If

            Return Col
        End Function

        Public Overridable Sub SetSequence(ByVal Col As IBBColumnHeading, ByVal NewIndex As Integer)
            ' A target past the end is clamped to the last position; a column not in the list is
            ' ignored.
            NewIndex = Math.Min(mArray.Count - 1, NewIndex)

            Dim oldIdx As Integer = mArray.IndexOf(Col)

            If oldIdx >= 0 Then
                If oldIdx = NewIndex Then
                    ' Nothing to do.
                    Return
                End If

                ' Remove from old position and insert it.
                mArray.RemoveAt(oldIdx)
                ' For example, moving A to 2 in [A, B, C] gives [B, C, A] with Sequences 0, 1, 2.
                mArray.Insert(NewIndex, Col)

                ' Update the sequences.
                Dim idx As Integer = 0
                For Each column As IBBColumnHeading In mArray
                    column.SetSettings(column.ID, column.Name, column.Style, column.DefaultWidth, column.DefaultVisible, column.Index, idx)
                    idx += 1
                Next column
            End If
        End Sub

        Public Overridable Sub ResetColumnsToDefaults() Implements IBBColumnHeadingCollection.ResetColumnsToDefaults
            ' The loop runs over a copy so it stays valid if a change hook alters the collection;
            ' an ArrayList enumerator fails once its list is modified.
            Dim arr As ArrayList = DirectCast(mArray.Clone(), ArrayList)

            For Each ColHead As IBBColumnHeading In arr
                ' The setters are used, so style clamping applies and hooks fire on change. A
                ' default width of zero or less leaves the current width. Sequence goes back to
                ' Index, but the list itself is not reordered.
                ColHead.Visible = ColHead.DefaultVisible

                If ColHead.DefaultWidth > 0 Then
                    ColHead.Width = ColHead.DefaultWidth
                End If

                ' Sequence defaults to original index.
                ColHead.Sequence = ColHead.Index
            Next ColHead
        End Sub

        Public Overridable Sub RestoreFromRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal CollectionName As String) Implements IBBColumnHeadingCollection.RestoreFromRegistry
            If oINI Is Nothing Then
                Return
            End If

            If Len(CollectionName) <= 0 Then
                Return
            End If

            ' SaveToRegistry builds the same section name; an empty or missing collection name
            ' restores nothing.
            Dim Section As String = "Column Preferences\Collection {" + CollectionName.GetHashCode().ToString() + "}"

            ' A copy is used for the same reason as in ResetColumnsToDefaults, since restoring
            ' fires change hooks.
            Dim arr As ArrayList = DirectCast(mArray.Clone(), ArrayList)

            For Each ColHead As IBBColumnHeading In arr
                ColHead.RestoreFromRegistry(oINI, Section)
            Next ColHead
        End Sub

        Public Overridable Sub SaveToRegistry(ByVal oINI As Eltelix.Core.Settings.UserIni, ByVal CollectionName As String) Implements IBBColumnHeadingCollection.SaveToRegistry
            If oINI Is Nothing Then
                Return
            End If

            If Len(CollectionName) <= 0 Then
                Return
            End If

            Dim Section As String = "Column Preferences\Collection {" + CollectionName.GetHashCode().ToString() + "}"

            oINI.DeleteSection(Section)

            ' The collection name is stored under an empty value name, beside the hashed section
            ' name.
            oINI.PutIni(Section, "", CollectionName)

            ' Columns save in list order, each into its own subsection under this section.
            For Each ColHead As IBBColumnHeading In mArray
                ColHead.SaveToRegistry(oINI, Section)
            Next ColHead
        End Sub

#End Region


        ' Implement ICollection.

#Region " ICollection interface "

        Public Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo
            ' Copies in display order.
            mArray.CopyTo(array, index)
        End Sub

        ReadOnly Property Count As Integer Implements ICollection.Count
            Get
                Return mArray.Count
            End Get
        End Property

        ReadOnly Property IsSynchronized As Boolean Implements ICollection.IsSynchronized
            Get
                Return mArray.IsSynchronized
            End Get
        End Property

        ReadOnly Property SyncRoot As Object Implements ICollection.SyncRoot
            Get
                Return mArray.SyncRoot
            End Get
        End Property

#End Region


#Region " IEnumerable interface "

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Enumerates in display order; changing the collection during enumeration makes the
            ' ArrayList enumerator throw.
            Return mArray.GetEnumerator()
        End Function

#End Region

    End Class ' TERM: BBColumnHeadingCollection class.

End Namespace
