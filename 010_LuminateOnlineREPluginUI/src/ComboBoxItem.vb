''' <summary>
''' Holds a display entry for a list control: ToString returns the name, which only the constructor
''' sets, and id can be changed later. num is a counter that Clear sets to zero and Increase raises
''' by one, so a caller can count hits per entry.
''' </summary>
Friend Class ComboBoxItem

    Private _name As String
    Private _num As Integer
    Private _id As Integer

    ReadOnly Property name As String
        Get
            Return _name
        End Get
    End Property

    Public Property num As Integer
        Get
            Return _num
        End Get
        Set(value As Integer)
            _num = value
        End Set
    End Property

    Public Property id As Integer
        Get
            Return _id
        End Get
        Set(value As Integer)
            _id = value
        End Set
    End Property

    Sub New(name As String, id As Integer)
        _name = name
        Me.id = id
    End Sub

    Public Overrides Function ToString() As String
        Return name
    End Function

    Public Sub Clear()
        num = 0
    End Sub

    Public Sub Increase()
        num = num + 1
    End Sub

End Class
