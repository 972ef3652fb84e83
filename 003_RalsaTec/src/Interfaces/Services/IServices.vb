' Service directory exposing one service, CreditCard.
Namespace Interfaces.Services
Public Interface IServices
   ReadOnly Property CreditCard() As ICreditCardService
End Interface
End Namespace
