' Detects Microsoft Office installations from two sources. The registry supplies the Excel
' executable path. Windows Installer supplies the installed product codes, which are filtered by
' the Office XP pattern and then asked where a known component of the requested product lives.
' IsOfficeXPProductInstalled combines them, using the installer lookup for every product and the
' registry path as the deciding check for Excel.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Imports Microsoft.Win32

Namespace UtilityCode
    Public Module MicrosoftOffice

        ''' <summary>
        ''' Success code for the msi.dll calls; MsiEnumProducts returns something else once the
        ''' index passes the last product.
        ''' </summary>
        Private Const ERROR_SUCCESS As Integer = 0

        ''' <summary>
        ''' VBByRefStr lets the API write the product code into a preallocated String, so callers
        ''' pass a 256-character buffer of null characters.
        ''' </summary>
        Private Declare Auto Function MsiEnumProducts Lib "msi.dll" ( _
                ByVal iProductIndex As Integer, _
                <MarshalAs(UnmanagedType.VBByRefStr)> ByRef sBuffer As String) _
            As Integer

        ''' <summary>
        ''' Uses the Unicode entry point explicitly; cbPath carries the buffer size in and the
        ''' written length out.
        ''' </summary>
        Private Declare Auto Function MsiGetComponentPath Lib "msi.dll" Alias "MsiGetComponentPathW" ( _
               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ProductCode As String, _
               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef ComponentCode As String, _
               <MarshalAs(UnmanagedType.VBByRefStr)> ByRef Path As String, _
               ByRef cbPath As Integer) As Integer

        'http://msdn.microsoft.com/library/default.asp?url=/library/en-us/msi/setup/office_product_codes.asp
        Public Enum OfficeProducts
            Access2002 = 1
            Excel2002 = 2
            FrontPage2002 = 3
            Outlook2002 = 4
            PowerPoint2002 = 5
            Publisher2002 = 6
            Word2002 = 7
            Access2003 = 8
            Excel2003 = 9
            Outlook2003 = 10
            PowerPoint2003 = 11
            Word2003 = 12
        End Enum
        ''' <summary>
        ''' Returns the path of excel.exe from the first version key found, newest first. It reads
        ''' the InstallRoot Path value and adds a backslash when missing, so Path "C:\Office\" gives
        ''' "C:\Office\excel.exe". Returns Nothing when no version key exists; registry errors
        ''' propagate because there is no Catch.
        ''' </summary>
        Public Function Excel_ExePath() As String

            Dim sPath As String

            'Excel versions we'll check for.
            Dim asVersions() As String = {"11.0", "10.0", "9.0", "8.0"}

            Dim oReg As RegistryKey
            Dim oXLsubkey As RegistryKey
            Dim sVersion As String
            Dim sbPath As New StringBuilder

            Try

                'Open the Office key.
                oReg = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Office")

                If Not oReg Is Nothing Then
                    'Look for each version of Excel.
                    For Each sVersion In asVersions
                        ' Attempt to open the Excel subkey as readonly.
                        oXLsubkey = oReg.OpenSubKey(String.Concat(sVersion, "\Excel\InstallRoot"))

                        ' If key exists...
                        If Not oXLsubkey Is Nothing Then
                            'See if the installation path exists.
                            sbPath.Append(oXLsubkey.GetValue("Path", ""))
                            If Not sbPath.ToString.EndsWith("\") Then sbPath.Append("\")
                            sbPath.Append("excel.exe")

                            sPath = sbPath.ToString
                            Exit For
                        End If
                    Next
                End If
            Finally
                'Close keys.
                If Not oXLsubkey Is Nothing Then oXLsubkey.Close()
                If Not oReg Is Nothing Then oReg.Close()
            End Try
            Return sPath
        End Function

        ''' <summary>
        ''' Compares the 27 characters after the first group of the braced product code with two
        ''' fixed tails. For "{XXXXXXXX-6000-11D3-8CFE-0050048383C9}", characters 10 to 36 are
        ''' "6000-11D3-8CFE-0050048383C9", so any first group matches. A code shorter than 37
        ''' characters makes Substring throw.
        ''' </summary>
        Private Function IsOfficeXPProductCode(ByVal sProductCode As String) As Boolean

            'Both Office XP Professional and Office XP Developer editions set
            '. the third octet of the product code to 6000, so use this
            '. value to determine if Microsoft Office XP is installed.

            If sProductCode.Trim.Substring(10, 27).CompareTo("6000-11D3-8CFE-0050048383C9") = 0 OrElse sProductCode.Trim.Substring(10, 27).CompareTo("6000-11D3-8CFE-0150048383C9") = 0 Then
                'Professional or Developer Edition
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Walks installed products by index until MsiEnumProducts stops returning success,
        ''' returning True at the first Office XP code; any exception, including one from a short
        ''' code, yields False.
        ''' </summary>
        Public Function IsOfficeXPInstalled() As Boolean

            Dim iIndex As Integer
            Dim sBuffer As String = StrDup(256, Chr(0))

            iIndex = 0

            Try
                Do While (MsiEnumProducts(iIndex, sBuffer) = ERROR_SUCCESS)
                    If IsOfficeXPProductCode(sBuffer) Then
                        Return True
                    Else
                        iIndex += 1
                    End If
                Loop

                Return False

            Catch ex As Exception
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Maps each product to the Windows Installer component GUID whose location stands for that
        ''' product; a value outside the listed cases returns Nothing.
        ''' </summary>
        Private Function GetOfficeComponentID(ByVal Product As OfficeProducts) As String

            Select Case Product
                Case OfficeProducts.Access2002
                    'Access  XP - Access Runtime component
                    Return "{CC29E967-7BC2-11D1-A921-00A0C91E2AA3}"
                Case OfficeProducts.Word2002
                    'Word XP - AutoCorrect Spelling Component
                    Return "{8E46FEFA-D973-6294-B305-E968CEDFFCB9}"
                Case OfficeProducts.Excel2002
                    'Excel XP - Excel Executable
                    Return "{5572D282-F5E5-11D3-A8E8-0060083FD8D3}"
                Case OfficeProducts.PowerPoint2002
                    'PowerPoint XP - PowerPoint Viewer Files component
                    Return "{FC780C4C-F066-40E0-B720-DA0F779B81A9}"
                Case OfficeProducts.Outlook2002
                    'Outlook XP - Outlook Executable component
                    Return "{DE6A97CD-93BF-455C-A45F-7694344B686F}"
                Case OfficeProducts.FrontPage2002
                    'FrontPage XP - Microsoft Office FrontPage Executable
                    'component
                    Return "{F8119365-D2DA-11D3-8631-00500483860A}"
                Case OfficeProducts.Publisher2002
                    'Publisher XP - Executable
                    Return "{CEC0B86F-7548-4BC0-B05C-E7150E4397E3}"
                Case OfficeProducts.Access2003
                    'Access  2003 - Access Runtime component
                    Return "{F2D782F8-6B14-4FA4-8FBA-565CDDB9B2A8}"
                Case OfficeProducts.Excel2003
                    'Excel 2003 - Excel Executable
                    Return "{A2B280D4-20FB-4720-99F7-40C09FBCE10A}"
                Case OfficeProducts.Outlook2003
                    'Outlook 2003 - Outlook Executable component
                    Return "{3CE26368-6322-4ABF-B11B-458F5C450D0F}"
                Case OfficeProducts.PowerPoint2003
                    'PowerPoint 2003 - PowerPoint executable
                    Return "{C86C0B92-63C0-4E35-8605-281275C21F97}"
                Case OfficeProducts.Word2003
                    'Word 2003 - AutoCorrect Spelling Component
                    Return "{1EBDE4BC-9A51-4630-B541-2561FA45CCC5}"
            End Select

        End Function


        ''' <summary>
        ''' Enumerates products as IsOfficeXPInstalled does and, for each Office XP code, asks where
        ''' the product's component is installed, returning the first path found or an empty string.
        ''' </summary>
        Public Function GetOfficeXPProductPath(ByVal Product As OfficeProducts) As String

            Dim iIndex As Integer
            Dim sBuffer As String = StrDup(256, Chr(0))
            Dim Path As String = StrDup(300, Chr(0))
            Dim doIt As Integer
            Dim cbPath As Integer
            Dim cid As String

            iIndex = 0
            cid = GetOfficeComponentID(Product)
            ' cbPath starts equal to the 300-character Path buffer.
            cbPath = 300

            Try
                doIt = MsiEnumProducts(iIndex, sBuffer)
                Do While (doIt = 0)
                    If IsOfficeXPProductCode(sBuffer) Then
                        'Found a Microsoft Office product.
                        doIt = MsiGetComponentPath(sBuffer.Trim, _
                            cid, Path, cbPath)
                        ' MsiGetComponentPath returns an install state rather than an error code;
                        ' positive states are taken as found, while zero and negative states move
                        ' on to the next product.
                        If doIt > 0 Then
                            Return Path.Trim
                        End If
                    End If
                    iIndex = iIndex + 1
                    doIt = MsiEnumProducts(iIndex, sBuffer)
                Loop
                Return ""
            Catch ex As Exception
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' True when the installer reports a non-empty path for the product; for Excel 2002 and
        ''' 2003 the answer instead depends on whether excel.exe exists at the registry path from
        ''' Excel_ExePath.
        ''' </summary>
        Public Function IsOfficeXPProductInstalled(ByVal Product As OfficeProducts) As Boolean
            'Get the installed location of the product specified and see if it exist
            Dim strPath As String = GetOfficeXPProductPath(Product)
            Dim fl As System.IO.FileInfo

            If strPath IsNot Nothing AndAlso strPath.Length > 0 Then
                Select Case Product
                    Case MicrosoftOffice.OfficeProducts.Excel2002, OfficeProducts.Excel2003
                        '--Different approach to see if excel is installed
                        fl = New System.IO.FileInfo(Excel_ExePath)
                        Return fl.Exists
                    Case Else
                        Return True
                End Select
            Else
                'Product is not installed.  Return false
                Return False
            End If
        End Function
    End Module
End Namespace
