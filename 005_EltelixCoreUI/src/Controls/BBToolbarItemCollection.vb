' Keeps toolbar items in an OrderedHash and announces each change through Friend events, which the
' owning toolbar uses to keep its child controls in step. InsertItem is raised after the item is
' stored, while RemoveItem and ClearItems are raised before removal, so handlers still find the
' item in the collection.
Option Strict On
Option Explicit On

Imports System.ComponentModel

Imports Eltelix.CoreUI.Controls
Imports Eltelix.Core.Collections
Imports System.Security.Permissions

Namespace Controls
Public Class BBToolbarItemCollection
  Inherits OrderedHash

  ''' <summary>
  ''' Event data carrying the affected item; every call here passes Nothing for InsertBefore.
  ''' </summary>
  Friend Class BBToolbarItemColArgs
    Inherits EventArgs

    Private _InsertBefore As BBToolbarItem
    Private _Item As BBToolbarItem

    Public ReadOnly Property InsertBefore() As BBToolbarItem
      Get
        Return _InsertBefore
      End Get
    End Property
    Public ReadOnly Property Item() As BBToolbarItem
      Get
        Return _Item
      End Get
    End Property

    Public Sub New(ByVal Item As BBToolbarItem, ByVal InsertBefore As BBToolbarItem)
      _InsertBefore = InsertBefore
      _Item = Item
    End Sub

  End Class

  Friend Event RemoveItem(ByVal sender As Object, ByVal args As BBToolbarItemColArgs)
  Friend Event ClearItems(ByVal sender As Object, ByVal args As EventArgs)
  Friend Event InsertItem(ByVal sender As Object, ByVal args As BBToolbarItemColArgs)
  Public Overloads Overrides Sub Add(ByVal Key As String, ByVal Value As Object)

    MyBase.Add(Key, Value)
    ' Value is cast to BBToolbarItem for the event, so values of any other type fail that cast.
    RaiseEvent InsertItem(Me, New BBToolbarItemCollection.BBToolbarItemColArgs(CType(Value, BBToolbarItem), Nothing))

  End Sub

  Public Overrides Sub Clear()
    RaiseEvent ClearItems(Me, New EventArgs())
    MyBase.Clear()
  End Sub

  Public Overrides Sub Remove(ByVal Value As Object)

    RaiseEvent RemoveItem(Me, New BBToolbarItemColArgs(CType(Value, BBToolbarItem), Nothing))

    MyBase.Remove(Value)

  End Sub

  Public Overrides Sub Remove(ByVal index As Integer)

    ' The index is turned into its item before removal, so the handler receives the item itself.
    RaiseEvent RemoveItem(Me, New BBToolbarItemColArgs(CType(MyBase.Item(index), BBToolbarItem), Nothing))

    MyBase.Remove(index)

  End Sub

  Public Overrides Sub Remove(ByVal Key As String)

    RaiseEvent RemoveItem(Me, New BBToolbarItemColArgs(CType(MyBase.Item(Key), BBToolbarItem), Nothing))

    MyBase.Remove(Key)

  End Sub

  Friend Sub New()
    'Friend so that the collection is only creatable by the toolbar
  End Sub

End Class
End Namespace
