' Obsolete source of page scripts and script links, both returned as String arrays.
Imports System

Namespace Interfaces.Parts
<Obsolete("Recommended alternative is to use System.Web.UI.ScriptManager for all page script management.")>
Public Interface INetCommunityControls

   ReadOnly Property Scripts() As String()
   ReadOnly Property ScriptLinks() As String()

End Interface
End Namespace
