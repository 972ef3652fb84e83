''' <summary>
''' An editor that can run in resolve-and-continue mode (shown by a bulk run to settle one
''' transaction) and reports how the user left it.
''' </summary>
Public Interface ISupportsResolveAndContinue
    Property ResolveAndContinueDialogResult As TransactionProcessor.EResolveAndContinueDialogResult
    Property ResolveAndContinueFormDisplayMode As TransactionProcessor.EResolveAndContinueFormDisplayMode
End Interface
