' Three approval states; UseFeedDefault is 0, the value of an unset field.
Namespace API.RSS
    Public Enum ApprovalState
        UseFeedDefault = 0
        Unapproved = 1
        Approved = 2
    End Enum
End Namespace
