Imports Eltelix.Core.UtilityCode
Imports Eltelix.Core.UtilityCode.Globalization
Imports Eltelix.Core.Exceptions
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Security.Principal


''' <summary>
''' The routines hold no state of their own; each call takes an optional computer name, where an
''' empty string or localhost means this machine.
''' </summary>
Public Module Win32Security


#Region " Functions "

    ''' <summary>
    ''' Returns True when sUserName is a direct member of any named group, or is found through
    ''' nested groups, on the given computer. Names are compared as uppercased DOMAIN\NAME strings.
    ''' A group that cannot be bound is skipped. If no group matches, the function ends without a
    ''' Return and so yields VB's default of False.
    ''' </summary>
    Public Function IsUserInOneOfTheseGroups(ByVal sUserName As String, _
                                             ByVal sGroupNames() As String, _
                                             Optional ByVal sComputer As String = "") As Boolean
        Try
            Dim oGroups As Object = Nothing
            Dim oAGroup As Object = Nothing
            Dim oMember As Object = Nothing
            Dim sFullUserName As String
            Dim sADsClass As String
            Dim sGroupName As String
            Dim oADSProvider As Object

            ' The name must be resolved before it is used to qualify an unqualified user, so that
            ' an empty computer name or localhost becomes the machine name.
            sComputer = fixupComputerName(sComputer)
            ' A bare name such as "bob" on machine PC1 becomes "PC1\bob"; a name that already
            ' holds a backslash or a slash is left as it is.
            If InStr(sUserName, "\") = 0 AndAlso InStr(sUserName, "/") = 0 Then
                sUserName = sComputer & "\" & sUserName
            End If

            oADSProvider = GetADSIProvider(sComputer)


            'uppercase name
            sUserName = sUserName.ToUpper()

            'check each group to see if username is a member
            For Each sGroupName In sGroupNames
                ' The variable is reset here so that a failed lookup below leaves it as Nothing
                ' rather than keeping the previous group.
                oAGroup = Nothing
                Try
                    ' A group that is missing or cannot be read on this computer is swallowed
                    ' here, so the loop moves on to the next name.
                    oAGroup = oADSProvider.GetObject("group", sGroupName)
                Catch ex As Exception
                    'ignore
                End Try
                If Not oAGroup Is Nothing Then
                    'enumerate members of the group
                    For Each oMember In oAGroup.Members
                        ' Members come back as bare names, so they are qualified from their Parent
                        ' path before being compared with the uppercased user name.
                        sFullUserName = GetFullUserName(oMember.Name, oMember.Parent)

                        'check if the name is a user, or if it is a nested group
                        sADsClass = oMember.Class.ToUpper()
                        ' The member's ADSI class decides the case: users are matched by name,
                        ' groups are matched by name and are also searched, and any other class is
                        ' ignored.
                        If sADsClass = "USER" Then
                            If sFullUserName.ToUpper() = sUserName Then
                                Return True
                            End If
                        ElseIf sADsClass = "GROUP" Then
                            'recurse
                            If sFullUserName.ToUpper() = sUserName Then
                                Return True
                            End If
                            If IsUserInADSGroup(sUserName, oAGroup) Then
                                Return True
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' Any exception, for example from binding the computer container, is logged as a
            ' security warning and reported as not a member.
            UtilityCode.TraceMessage.WriteLine("Win32Security.UserIsInGroup failed: " & ex.Message, UtilityCode.TraceMessage.MessageType.WarningSecurityFail)
            Return False
        End Try
    End Function
    Public Function IsUserInOneOfTheseGroups(ByVal oIdentity As WindowsIdentity, _
                                             ByVal sGroupNames() As String, _
                                             Optional ByVal sComputer As String = "") As Boolean
        Return IsUserInOneOfTheseGroups(oIdentity.Name, sGroupNames, sComputer)
    End Function

    Private Function GetFullUserName(ByVal sUserName As String, ByVal sADSPath As String)
        If InStr(sUserName, "\") > 0 Then
            Return (sUserName)
        Else
            Dim iLastIdx As Integer
            iLastIdx = sADSPath.LastIndexOf("/")
            If iLastIdx >= 0 Then
                Dim sDomain As String
                sDomain = sADSPath.Substring(iLastIdx + 1)
                Return sDomain & "\" & sUserName
            Else
                Return sUserName
            End If
        End If
    End Function

    ''' <summary>
    ''' Single-group form of IsUserInOneOfTheseGroups; it wraps the name in a one-element array.
    ''' </summary>
    Public Function IsUserInGroup(ByVal sUserName As String, _
                                  ByVal sGroupName As String, _
                                  Optional ByVal sComputer As String = "") As Boolean
        Dim asGroupNames(0) As String
        asGroupNames(0) = sGroupName
        Return IsUserInOneOfTheseGroups(sUserName, asGroupNames, sComputer)
    End Function
    Public Function IsUserInGroup(ByVal oIdentity As WindowsIdentity, _
                                  ByVal sGroupName As String, _
                                  Optional ByVal sComputer As String = "") As Boolean
        Return IsUserInGroup(oIdentity.Name, sGroupName, sComputer)
    End Function

    ''' <summary>
    ''' Recursively searches one already-bound ADSI group. The caller must pass a DOMAIN\NAME user
    ''' name, and it is compared without regard to case. Any error anywhere in the walk, including
    ''' inside a nested group, gives False instead of an exception.
    ''' </summary>
    Public Function IsUserInADSGroup(ByVal sDomainQualifiedUserName As String, ByVal oADSGroup As Object) As Boolean
        Try
            Dim oAMember As Object
            Dim sFullUserName As String
            Dim sADsClass As String

            'uppercase name
            sDomainQualifiedUserName = sDomainQualifiedUserName.ToUpper()

            'enumerate members of the group
            For Each oAMember In oADSGroup.Members
                sFullUserName = GetFullUserName(oAMember.Name, oAMember.Parent)

                'check if the name is a user, or if it is a nested group
                sADsClass = oAMember.Class.ToUpper()
                If sADsClass = "USER" Then
                    If sFullUserName.ToUpper() = sDomainQualifiedUserName Then
                        Return True
                    End If
                ElseIf sADsClass = "GROUP" Then
                    Dim sADSPath As String = oAMember.ADSPath
                    If sADSPath.ToUpper = "WINNT://EVERYONE" Then
                        Return True
                    ElseIf IsUserInADSGroup(sDomainQualifiedUserName, oAMember) Then
                        'recurse
                        Return True
                    End If
                End If
            Next
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a user, or a group when no user of that name exists, to a local group and commits the
    ''' change with SetInfo. Errors are not caught here: a missing target group fails at GetObject,
    ''' and an unknown member name raises the user lookup's EltelixException.
    ''' </summary>
    Public Sub AddUserToGroup(ByVal sDomainQualifiedUserName As String, _
                              ByVal sGroupName As String, _
                              Optional ByVal sComputerName As String = "")
        Dim oADSWinNT As Object
        Dim oADSGroup As Object
        Dim oADSUser As Object

        sComputerName = fixupComputerName(sComputerName)

        oADSWinNT = GetADSIProvider(sComputerName)
        ' Binding the target group first means a bad group name fails before any member lookup is
        ' made.
        oADSGroup = oADSWinNT.GetObject("group", sGroupName)
        If InStr(sDomainQualifiedUserName, "\") = 0 Then
            sDomainQualifiedUserName = sComputerName & "\" & sDomainQualifiedUserName
        End If
        sDomainQualifiedUserName = Replace(sDomainQualifiedUserName, "\", "/")

        Try
            oADSUser = vbGetObjectAndTrapError("WinNT://" & sDomainQualifiedUserName & ",user")
        Catch ex As Exception
            ' At this point oADSUser has never been assigned, so this test always passes and the
            ' lookup falls back to the ",group" class path.
            If oADSUser Is Nothing Then
                Try
                    'try the group
                    oADSUser = vbGetObjectAndTrapError("WinNT://" & sDomainQualifiedUserName & ",group")
                Catch ex2 As Exception
                    'invalid group/user name, throw the exception
                    Throw ex
                End Try
            End If
        End Try

        Dim ADSPathUser As String
        'Here oADSUser is not necessarily a user; it might be a group. (the group thing happens when we are granting access to groups that work on client computers).
        'but, Regardless, we use the property key of "Group" in the adspath, because GROUP and USER name spaces both are of type 'group'
        ADSPathUser = oADSUser.adsPath
        ' Add takes the member's full ADsPath, and the change is only stored in the directory once
        ' SetInfo runs.
        oADSGroup.Add(ADSPathUser)

        oADSGroup.SetInfo()
    End Sub

    ''' <summary>
    ''' Mirror of AddUserToGroup with Remove in place of Add. It resolves names and reports errors
    ''' the same way, so a name that is neither a user nor a group raises the user lookup's
    ''' exception.
    ''' </summary>
    Public Sub RemoveUserFromGroup(ByVal sDomainQualifiedUserName As String, _
                                   ByVal sGroupName As String, _
                                   Optional ByVal sComputerName As String = "")
        Dim oADSWinNT As Object
        Dim oADSGroup As Object
        Dim oADSUser As Object

        sComputerName = fixupComputerName(sComputerName)

        oADSWinNT = GetADSIProvider(sComputerName)
        oADSGroup = oADSWinNT.GetObject("group", sGroupName)
        If InStr(sDomainQualifiedUserName, "\") = 0 Then
            sDomainQualifiedUserName = sComputerName & "\" & sDomainQualifiedUserName
        End If
        sDomainQualifiedUserName = Replace(sDomainQualifiedUserName, "\", "/")

        Try
            oADSUser = vbGetObjectAndTrapError("WinNT://" & sDomainQualifiedUserName & ",user")
        Catch ex As Exception
            If oADSUser Is Nothing Then
                Try
                    'try the group
                    oADSUser = vbGetObjectAndTrapError("WinNT://" & sDomainQualifiedUserName & ",group")
                Catch ex2 As Exception
                    'invalid group/user name, throw the exception
                    Throw ex
                End Try
            End If
        End Try

        Dim ADSPathUser As String
        'Here oADSUser is not necessarily a user; it might be a group. (the group thing happens when we are granting access to groups that work on client computers).
        'but, Regardless, we use the property key of "Group" in the adspath, because GROUP and USER name spaces both are of type 'group'
        ADSPathUser = oADSUser.adsPath
        oADSGroup.Remove(ADSPathUser)

        oADSGroup.SetInfo()
    End Sub

    ''' <summary>
    ''' Maps an empty name, "localhost" or "(localhost)" in any case to Environment.MachineName and
    ''' returns any other name unchanged, including its original casing.
    ''' </summary>
    Private Function fixupComputerName(ByVal sComputerName As String) As String
        If Len(sComputerName) = 0 Then
            Return Environment.MachineName
        Else
            Dim sCN As String
            sCN = sComputerName.ToUpper()
            If sCN = "LOCALHOST" OrElse sCN = "(LOCALHOST)" Then
                Return Environment.MachineName
            Else
                Return sComputerName
            End If
        End If
    End Function

    Public Function GetADSIProvider(Optional ByVal sComputerName As String = "") As Object

        Dim sProvider As String
        sProvider = "WinNT://" & fixupComputerName(sComputerName) & ",computer"
        Return vbGetObjectAndTrapError(sProvider)
    End Function

    ''' <summary>
    ''' Only the group lookup is guarded: a computer that cannot be bound makes GetADSIProvider
    ''' throw out of this function instead of returning False.
    ''' </summary>
    Public Function GroupExists(ByVal sGroupName As String, Optional ByVal sComputerName As String = "") As Boolean
        sComputerName = fixupComputerName(sComputerName)
        Dim oADSWinNT As Object
        Dim oADSGroup As Object

        oADSWinNT = GetADSIProvider(sComputerName)

        Try
            oADSGroup = oADSWinNT.GetObject("group", sGroupName)
            If oADSGroup Is Nothing Then
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Creates a local group, sets the description only when one is given, and commits with
    ''' SetInfo. When Create returns Nothing, nothing is saved and no error is raised.
    ''' </summary>
    Public Sub CreateGroup(ByVal sGroupName As String, _
                           Optional ByVal sDescription As String = "", _
                           Optional ByVal sComputerName As String = "")
        sComputerName = fixupComputerName(sComputerName)
        Dim oADSWinNT As Object
        Dim oADSGroup As Object

        oADSWinNT = GetADSIProvider(sComputerName)

        oADSGroup = oADSWinNT.Create("group", sGroupName)
        If Not oADSGroup Is Nothing Then
            If Not sDescription Is Nothing AndAlso sDescription.Length > 0 Then
                oADSGroup.Description = sDescription
            End If
            oADSGroup.SetInfo()
        End If

    End Sub

    ''' <summary>
    ''' Deletes a group through its parent container. The group's Parent ADsPath is bound and Delete
    ''' is called with the group's own Name, so the group is removed from the container that
    ''' actually holds it.
    ''' </summary>
    Public Sub DropGroup(ByVal sGroupName As String, _
                         Optional ByVal sComputerName As String = "")
        sComputerName = fixupComputerName(sComputerName)
        Dim oADSWinNT As Object
        Dim oADSGroup As Object
        Dim oParentAds As Object

        oADSWinNT = GetADSIProvider(sComputerName)

        oADSGroup = oADSWinNT.GetObject("group", sGroupName)
        If Not oADSGroup Is Nothing Then
            'get the parent form ADS provider
            oParentAds = vbGetObjectAndTrapError(oADSGroup.Parent)

            If Not oParentAds Is Nothing Then
                oParentAds.Delete("group", oADSGroup.Name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both groups are looked up on the same computer, and the child's ADsPath is added to the
    ''' parent. Lookup or Add errors propagate, and SetInfo commits the change.
    ''' </summary>
    Public Sub AddGroupToGroup(ByVal sParentGroupName As String, _
                               ByVal sChildGroupName As String, _
                               Optional ByVal sComputerName As String = "")
        sComputerName = fixupComputerName(sComputerName)
        Dim oADSWinNT As Object
        Dim oADSChildGroup As Object
        Dim oADSParentGroup As Object
        Dim sChildADSPath As String

        oADSWinNT = GetADSIProvider(sComputerName)

        oADSParentGroup = oADSWinNT.GetObject("group", sParentGroupName)
        oADSChildGroup = oADSWinNT.GetObject("group", sChildGroupName)
        sChildADSPath = oADSChildGroup.adsPath
        oADSParentGroup.Add(sChildADSPath)
        oADSParentGroup.SetInfo()
    End Sub

    ''' <summary>
    ''' Reverses AddGroupToGroup by removing the child group's ADsPath from the parent group and
    ''' committing with SetInfo.
    ''' </summary>
    Public Sub RemoveGroupFromGroup(ByVal sParentGroupName As String, _
                                    ByVal sChildGroupName As String, _
                                    Optional ByVal sComputerName As String = "")
        sComputerName = fixupComputerName(sComputerName)
        Dim oADSWinNT As Object
        Dim oADSChildGroup As Object
        Dim oADSParentGroup As Object
        Dim sChildADSPath As String

        oADSWinNT = GetADSIProvider(sComputerName)

        oADSParentGroup = oADSWinNT.GetObject("group", sParentGroupName)
        oADSChildGroup = oADSWinNT.GetObject("group", sChildGroupName)
        sChildADSPath = oADSChildGroup.adsPath
        oADSParentGroup.Remove(sChildADSPath)
        oADSParentGroup.SetInfo()
    End Sub

    ''' <summary>
    ''' Unlike the user check, groups are matched only by bare name, uppercased, with no domain
    ''' prefix. A parent group that cannot be bound is not skipped: its error ends the whole search,
    ''' which is logged and returns False.
    ''' </summary>
    Public Function IsGroupInOneOfTheseGroups(ByVal sGroupName As String, _
                                              ByVal sGroupNames() As String, _
                                              Optional ByVal sComputer As String = "") As Boolean
        Try
            Dim sComputerName As String
            Dim oADSProvider As Object
            Dim oADSChildGroup As Object
            Dim oADSParentGroup As Object
            Dim sUpperGroupName As String
            Dim sGroupToCheck As String
            Dim sADsClass As String

            sComputerName = fixupComputerName(sComputer)
            oADSProvider = GetADSIProvider(sComputerName)

            sUpperGroupName = sGroupName.ToUpper

            'check each group to see if sGroupName is a member
            For Each sGroupToCheck In sGroupNames
                oADSParentGroup = oADSProvider.GetObject("group", sGroupToCheck)

                'enumerate members of the group
                For Each oADSChildGroup In oADSParentGroup.Members
                    'check if the name is a user, or if it is a nested group
                    sADsClass = oADSChildGroup.Class.ToUpper()
                    ' Only members of class GROUP are considered; users inside the parent groups
                    ' are ignored.
                    If sADsClass = "GROUP" Then
                        If oADSChildGroup.Name.ToString.ToUpper.CompareTo(sUpperGroupName) = 0 Then
                            'Same name
                            Return True
                        ElseIf IsGroupInADSGroup(sUpperGroupName, oADSChildGroup) Then
                            'recurse
                            Return True
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            UtilityCode.TraceMessage.WriteLine("Win32Security.GroupIsInGroup failed: " & ex.Message, UtilityCode.TraceMessage.MessageType.WarningSecurityFail)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Recursive name search under one bound group. Each level uppercases the name again because
    ''' the recursive call passes the name as it was given. Any error gives False.
    ''' </summary>
    Public Function IsGroupInADSGroup(ByVal sGroupName As String, ByVal oADSGroup As Object) As Boolean
        Try
            Dim oADSChildGroup As Object
            Dim sUpperGroupName As String
            Dim sADsClass As String

            sUpperGroupName = sGroupName.ToUpper

            'enumerate members of the group
            For Each oADSChildGroup In oADSGroup.Members
                'check if the name is a user, or if it is a nested group
                sADsClass = oADSChildGroup.Class.ToUpper()
                If sADsClass = "GROUP" Then
                    If oADSChildGroup.Name.ToString.ToUpper.CompareTo(sUpperGroupName) = 0 Then
                        'Same name
                        Return True
                    ElseIf IsGroupInADSGroup(sGroupName, oADSChildGroup) Then
                        'recurse
                        Return True
                    End If
                End If
            Next
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Note the argument order: parent first, then child. The call below passes them in the reverse
    ''' order, child then a one-element array holding the parent.
    ''' </summary>
    Public Function IsGroupInGroup(ByVal sParentGroup As String, _
                                   ByVal sChildGroup As String, _
                                   Optional ByVal sComputer As String = "") As Boolean
        Dim asGroupNames(0) As String
        asGroupNames(0) = sParentGroup
        Return IsGroupInOneOfTheseGroups(sChildGroup, asGroupNames, sComputer)
    End Function

    ''' <summary>
    ''' Wraps VB GetObject. Any failure is rethrown as a EltelixException that carries the path
    ''' in its message and the original exception as the inner one.
    ''' </summary>
    Private Function vbGetObjectAndTrapError(ByVal sPath As String) As Object
        'Sometimes the COM GetObject function returns Nothing instead of a bona fide 
        'exception.  Wrap it here and throw a reasonable-looking exception.
        Try
            Dim oResult As Object = GetObject(sPath)
            If oResult Is Nothing Then
                ' This exception is caught by the Catch just below, so callers only ever see the
                ' EltelixException, with this one as its inner exception.
                Throw New InvalidOperationException("GetObject returned Nothing.")
            End If
            Return oResult
        Catch ex As Exception
            Throw New Exceptions.EltelixException("Unable to get object with path " & sPath, ex)
        End Try
    End Function
#End Region

End Module
