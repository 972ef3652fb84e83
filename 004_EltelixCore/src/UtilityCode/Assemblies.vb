Option Strict On
Option Explicit On 

Imports System
Imports System.IO.Path
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Soap
Imports System.Reflection

Namespace UtilityCode


    Public Class Assemblies

#Region " Nested Classes "

        ''' <summary>
        ''' Raised by GetAssembly for every load failure, carrying the path that failed so callers
        ''' can report which file could not be loaded.
        ''' </summary>
        Public Class AssemblyLoadException
            Inherits Exception

            Private _filename As String

            Public ReadOnly Property FileName() As String
                Get
                    Return _filename
                End Get
            End Property

            Public Sub New(ByVal msg As String, ByVal fileName As String)
                MyBase.New(msg)
                _filename = fileName
            End Sub

            Public Sub New(ByVal msg As String, ByVal fileName As String, ByVal innerException As Exception)
                MyBase.New(msg, innerException)
                _filename = fileName
            End Sub

            Public Sub New()
                MyBase.New()
            End Sub

        End Class


#End Region


#Region " Public Methods "

        ''' <summary>
        ''' Returns either matching Type objects or new instances of them, depending on
        ''' CreateInstances; any load failure surfaces as an AssemblyLoadException.
        ''' </summary>
        Function GetSelectTypes(ByVal AssemblyFileName As String, ByVal CheckType As System.Type, ByVal CreateInstances As Boolean) As ArrayList
            Dim objs As New ArrayList
            Dim assembly As Assembly = GetAssembly(AssemblyFileName)

            Dim obj As Object
            Dim t As System.Type


            ' Only public types are examined, so non-public implementations are never found.
            For Each t In assembly.GetExportedTypes
                Select Case CheckType.IsInterface
                    Case True
                        ' A non-Nothing result from GetInterface means the type implements the
                        ' interface, matched by its full name.
                        If t.GetInterface(CheckType.FullName) Is Nothing = False Then
                            If CreateInstances Then
                                ' CreateInstance runs a parameterless constructor, so each matched
                                ' type needs one when instances are requested.
                                obj = (assembly.CreateInstance(t.FullName))
                                objs.Add(obj)
                            Else
                                objs.Add(t)
                            End If
                        End If
                    Case False
                        ' IsSubclassOf excludes CheckType itself, and a CheckType that is neither
                        ' an interface nor a class, such as a structure, matches nothing.
                        If CheckType.IsClass Then
                            If t.IsSubclassOf(CheckType) Then
                                If CreateInstances Then
                                    obj = (assembly.CreateInstance(t.FullName))
                                    objs.Add(obj)
                                Else
                                    objs.Add(t)
                                End If
                            End If
                        End If
                End Select
            Next

            Return objs

        End Function

        Function GetSelectTypes(ByVal AssemblyFileName As String, ByVal CheckType As System.Type) As ArrayList
            Return GetSelectTypes(AssemblyFileName, CheckType, False)
        End Function

#End Region


#Region " Private Methods "

        Private Function GetAssembly(ByVal FileName As String) As Assembly
            Dim assm As Assembly = Nothing

            Try
                ' LoadFrom loads the assembly from the given file path.
                assm = Assembly.LoadFrom(FileName)
            Catch ex As BadImageFormatException
                ' Bad image formats and all other load errors are wrapped the same way, with the
                ' original message after a line break and the exception kept as the inner one.
                Throw New AssemblyLoadException("Error loading package from : " & FileName & Chr(13) & Chr(10) & ex.Message, FileName, ex)

            Catch ex As Exception
                Throw New AssemblyLoadException("Error loading package from : " & FileName & Chr(13) & Chr(10) & ex.Message, FileName, ex)
            End Try

            Return assm

        End Function

#End Region


    End Class

End Namespace
