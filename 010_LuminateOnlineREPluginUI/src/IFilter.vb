''' <summary>
''' Common lifecycle for filters: Setup, IsActive, Reset, Save and a ReCount event. IConstitFilter
''' adds a Passes test for constituent transactions, and IGiftFilter adds Passes and PassesTemp
''' overloads per transaction type.
''' </summary>
Interface IFilter
    Sub Setup()
    Function IsActive() As Boolean
    Sub Reset()
    Sub Save()
    Event ReCount()
End Interface

Interface IConstitFilter
    Inherits IFilter
    Function Passes(ByVal constitTrans As Eltelix.WebServices.Adapter.RE.LO.Data.ConstituentTransaction) As Boolean
End Interface
Interface IGiftFilter
    Inherits IFilter
    Function Passes(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction) As Boolean
    ''' <summary>
    ''' PassesTemp overloads cover the same three transaction types as Passes, and VB picks the
    ''' overload by the argument's declared type.
    ''' </summary>
    Function PassesTemp(ByVal r As Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction) As Boolean
    Function PassesTemp(ByVal g As Eltelix.WebServices.Adapter.RE.LO.Data.GiftTransaction) As Boolean
    Function PassesTemp(ByVal g As Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction) As Boolean

    Function Passes(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.TeamRaiserRegistrationTransaction) As Boolean
    Function Passes(ByVal trans As Eltelix.WebServices.Adapter.RE.LO.Data.LOCalendarEventRegistrationTransaction) As Boolean
End Interface
