''' <summary>
''' The plug-in's LuminateTransaction table.
''' </summary>
Friend NotInheritable Class LuminateTransaction
    ''' <summary>Days after download that a processed or deleted transaction is purged.</summary>
    Public Const EXPIRATION_DAYS As Integer = 30
End Class
