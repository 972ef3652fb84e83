' Declares the update-service proxy's completion delegate and its product enum. The enum members
' have no initializers, so LuminateOnline is 0 and EducationEdge is 1. XML serialization writes
' them by member name, so renaming a member changes what is sent.
Option Strict Off
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace LuminateOnlineREPlugin.PluginUpdateService
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0")>  _
    Public Delegate Sub GetLatestVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetLatestVersionCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0")>  _
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum PluginName
        
        LuminateOnline
        
        EducationEdge
    End Enum
    
End Namespace
