' Lets an object expose the BBCommandProvider that holds its commands.
Namespace BBCommands
    Public Interface IBBCommandProvider
        ReadOnly Property BBCommands() As BBCommandProvider
    End Interface
End Namespace
