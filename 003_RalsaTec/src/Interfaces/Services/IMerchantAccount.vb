' Merchant account with an Integer ID and a display Name.
Imports System

Namespace Interfaces.Services
Public Interface IMerchantAccount
   ReadOnly Property ID() As Integer
   ReadOnly Property Name() As String
End Interface
End Namespace
