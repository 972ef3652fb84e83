Imports RalsaTec.API.Transactions

Namespace API
    ''' <summary>
    ''' This is the only constructor, so Message, AdditionalInfo and BadValue must always be given;
    ''' there is no parameterless form.
    ''' </summary>
    Public Class RecordNotFoundException
        Inherits APIException

#Region "Constructors"
        ''' <summary>
        ''' Initializes a new instance of the APIException class .
        ''' </summary>
        ''' <param name="Message">The message that describes the error. </param>
        ''' <param name="AddtionalInfo">A detailed description of the error.</param>
        ''' <param name="BadData">The data that was invalid.</param>
        ''' <param name="innerException">[optional] The exception that is the cause of the current exception. If the innerException parameter is not a null reference, the current exception is raised in a catch block that handles the inner exception. </param>
        Public Sub New(ByVal Message As String, ByVal AddtionalInfo As String, ByVal BadData As Object, Optional ByVal innerException As System.Exception = Nothing)
            ' Calls the two-argument base constructor and then sets both fields, which gives the
            ' same result as the base four-argument constructor.
            MyBase.New(Message, innerException)
            With Me
                .AdditionalInfo = AddtionalInfo
                .BadValue = BadData
            End With
        End Sub
#End Region

    End Class
End Namespace
