' Builds and runs a dashboard inside an mshtml document supplied by the plugin: it renders panels
' for transaction types and options, shows errors and a busy overlay, and routes clicks on the
' panels. The constructor captures the document, the session context and the dashboard div, and
' DrawDashboard is then called to fill that div. Panels are appended to the div as HTML strings;
' its onclick event goes to DashboardClick, which reads the id and the guid and canClick
' attributes that InsertPanel wrote. Transaction types without multi-user support are locked
' around processing, and the dashboard is refreshed afterwards. If expected marker elements are
' missing from the page, the user is told, RE7 main windows in the current session are asked to
' close, and the executable is started again.
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading.Tasks
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports Eltelix.PIA.RE7.BBInterfaces
Imports RalsaTec.TransactionProcessing

Friend Class Dashboard
    Private WithEvents moDoc As mshtml.HTMLDocument
    Private moSC As IBBSessionContext
    Private moPlugin As Plugin
    ''' <summary>
    ''' WithEvents is what lets the Handles clause on DashboardClick bind to this div's onclick
    ''' event.
    ''' </summary>
    Private WithEvents moDashDiv As mshtml.HTMLDivElement
    Private Const UNKNOWN_DISPLAY_VALUE As String = "?"
    ''' <summary>
    ''' The leading backslash matters because CollectFoundVersionPaths appends this straight to a
    ''' directory path with no separator.
    ''' </summary>
    Private Const PLUGIN_UI_ASSEMBLY As String = "\LuminateOnlineREPluginUI.dll"
    Private _ctx As IBBSessionContext
    Private _infos As New Dictionary(Of String, AboutInfo)
    ''' <summary>
    ''' LoadCompleted compares exception messages to this exact text to decide whether to show it as
    ''' the page heading instead of as an error.
    ''' </summary>
    Private updateMessage As String = "The Raiser's Edge and Luminate Online integration has been updated. Please restart The Raiser's Edge."

    ''' <summary>
    ''' Loads the Transactions dashboard panel
    ''' </summary>
    Public Sub New(ByVal plugin As Plugin)
        moPlugin = plugin
        moDoc = plugin.Document
        moSC = plugin.SessionContext
        ' The page must contain an element with id TransactionDashboard, because later methods use
        ' moDashDiv without checking it for Nothing.
        moDashDiv = moDoc.getElementById("TransactionDashboard")
    End Sub

    ''' <summary>
    ''' A non-empty disabledReason draws the transaction panels in their disabled style and shows
    ''' the reason in the error div; an empty one hides the error div.
    ''' </summary>
    Friend Sub DrawDashboard(Optional ByVal disabledReason As String = "")
        Dim moDivErrorMessage As mshtml.HTMLDivElement

        ' First, check if the html is the new version.  If it's an old version, we
        ' may need to reload the UI and restart RE
        NewDashboard()

        Try
            Dim moSecurity As IBBSecurityAccess = moSC.Security()

            ' Any non-empty reason disables both transaction panels, but they are still drawn,
            ' with disabled images and no click action.
            Dim isTransactionDisabled As Boolean = Not String.IsNullOrEmpty(disabledReason)
            ' When the transaction objects are missing, no panels are drawn, but the error div
            ' below is still updated.
            If moPlugin.mTransactionMain IsNot Nothing AndAlso moPlugin.mTransactionMain.TransactionTypes IsNot Nothing Then

                With moPlugin.mTransactionMain.TransactionTypes

                    ' Review tab
                    InsertTransactionPanel(.Item("DCEAFCC7-0290-488e-A194-953DE66D6AAB"), moSecurity.AccessToActionConstituent(ESecurityAccessActionConstituent.Allow), isTransactionDisabled, "Review changes, add new records, and manage potential matches.")

                    ' Gift Processing tab
                    InsertTransactionPanel(.Item("9DC7AD6E-BDAD-4704-A719-4610D665B33A"), _
                        moSecurity.AccessToConstituent(ESecurityAccessConstituent.AddNew) AndAlso _
                        moSecurity.AccessToGift(ESecurityAccessGift.AccessGiftTransRevision), _
                        isTransactionDisabled, "Organize gifts from Luminate Online into batches.")

                    ' Options tab
                    InsertOptionsPanel(moSecurity.AccessToConstituent(ESecurityAccessConstituent.AddNew))

                End With
            End If
        Catch ex As Exception
            ' Any failure from the security checks or panel insertion replaces the caller's
            ' reason, so the error text is shown; panels inserted before the failure stay in the
            ' div.
            disabledReason = "Error loading plugin panels"
        End Try

        moDivErrorMessage = moDoc.getElementById("divErrorMessage")
        If Not String.IsNullOrEmpty(disabledReason) Then
            moDivErrorMessage.innerText = disabledReason
            ' An empty display value falls back to the stylesheet's default, which makes the div
            ' visible again.
            moDivErrorMessage.style.display = ""
            moDivErrorMessage.style.fontWeight = "bold"
        Else
            moDivErrorMessage.style.display = "none"
        End If
    End Sub

    ''' <summary>
    ''' A Nothing argument means initialization succeeded and the dashboard div is shown; otherwise
    ''' the dashboard is hidden and the error div is shown.
    ''' </summary>
    Friend Sub LoadCompleted(Optional ByVal ex As Exception = Nothing)
        Dim moDivErrorMessage As mshtml.HTMLDivElement = moDoc.getElementById("divErrorMessage")

        If ex Is Nothing Then
            moDashDiv.style.display = ""
        Else
            ' This is an exact string match, so only an exception carrying updateMessage word for
            ' word moves into the heading.
            If ex.Message = updateMessage Then
                moDoc.getElementById("heading").innerText = ex.Message
                moDoc.getElementById("subheading").innerText = ""
            Else
                moDivErrorMessage.innerText = "An error occurred initializing the plugin: " & vbNewLine & ex.Message
            End If

            moDivErrorMessage.style.display = ""
            moDashDiv.style.display = "none"
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the Processing overlay. For example, msg "Loading gift processing" gives
    ''' "Loading gift processing, please wait...", and an empty msg gives "Please wait...".
    ''' </summary>
    Friend Sub Busy(ByVal value As Boolean, Optional ByVal msg As String = "")

        If value Then
            Cursor.Current = Cursors.WaitCursor
            CenterProcessingDiv()
            Dim sb As New StringBuilder(msg)
            If sb.Length > 0 Then
                sb.Append(", ")
                sb.Append("p")
            Else
                sb.Append("P")
            End If
            sb.Append("lease wait...")
            moDoc.getElementById("WaitMsg").innerText = sb.ToString
            ' Switches the overlay from the connecting image to the loading image.
            moDoc.getElementById("ImgConnecting").style.display = "none"
            moDoc.getElementById("ImgLoading").style.display = ""
            moDoc.getElementById("Processing").style.display = ""
        Else
            Dim moDiv As mshtml.HTMLDivElement
            moDiv = moDoc.getElementById("Processing")
            ' The hiding path checks for Nothing, so it can run from DashboardClick's Finally even
            ' when the overlay elements are absent.
            If moDiv IsNot Nothing Then moDiv.style.display = "none"
            moDiv = moDoc.getElementById("WaitMsg")
            If moDiv IsNot Nothing Then moDiv.innerText = ""
            Cursor.Current = Cursors.Default
        End If

        ' Pumps pending window messages so the cursor and overlay repaint before a long
        ' synchronous call such as ProcessTransactions starts.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Val reads the leading number of a style value such as "200px". With offsetHeight 600, height
    ''' "200px" and scrollTop 0, top becomes 600\2 - 200\2 = 200. An empty height yields 0, which
    ''' puts the div's top edge at the centre.
    ''' </summary>
    Private Sub CenterProcessingDiv()
        ' Find dimensions of browser client area and resize/center overlay DIV tag
        Dim moBody As mshtml.HTMLBody
        Dim moDiv As mshtml.HTMLDivElement

        moBody = CType(moDoc.body, mshtml.HTMLBody)
        moDiv = CType(moDoc.getElementById("Processing"), mshtml.HTMLDivElement)

        moDiv.style.top = CStr(moBody.scrollTop + (moDoc.body.offsetHeight \ 2 - Val(moDiv.style.height) \ 2))
        moDiv.style.left = CStr(moBody.scrollLeft + (moDoc.body.offsetWidth \ 2 - Val(moDiv.style.width) \ 2))

    End Sub

    ''' <summary>
    ''' Both LOREgraphic and TempVersionHackForFeb2015 must be present. If either is missing, a
    ''' restart is triggered and the dashboard div is left uncleared, and DrawDashboard still
    ''' carries on afterwards.
    ''' </summary>
    Private Sub NewDashboard()
        ' Verify the body of the html is the new loIndexBody
        ' If it's not, restart RE so that we include the new
        ' html
        moDoc.getElementById("heading").style.display = ""
        moDoc.getElementById("subheading").style.display = ""
        If moDoc.getElementById("LOREgraphic") IsNot Nothing Then
            moDoc.getElementById("LOREgraphic").style.display = ""
        Else
            TemporaryReloadHack()
            Return
        End If
        If moDoc.getElementById("TempVersionHackForFeb2015") Is Nothing Then
            TemporaryReloadHack()
            Return
        End If
        ' Clearing the div before panels are inserted keeps a redraw from adding a second copy of
        ' every panel.
        moDashDiv.innerHTML = ""
    End Sub

    Private Sub TemporaryReloadHack()
        MsgBox("The Raiser's Edge and Luminate Online integration has been updated. The Raiser's Edge will now restart to complete the process.", MsgBoxStyle.OkOnly, moPlugin.SessionContext.MsgBoxCaption)
        ' To restart, get the current process and find out main window handle
        Dim processId = System.Diagnostics.Process.GetCurrentProcess.SessionId()
        Dim processes = System.Diagnostics.Process.GetProcessesByName("RE7")
        ' Find other processes for this session Id and close the main window
        For Each p In processes
            ' Only RE7 processes in the same session are closed, which includes the current
            ' process when it is named RE7; processes in other sessions are left alone.
            If p.SessionId() = processId Then
                Try
                    ' CloseMainWindow only posts a close request and does not wait, so the new
                    ' instance can start while the old windows are still closing.
                    p.CloseMainWindow()
                Catch innerEx As Exception
                    'Fail silently, even though we don't want this to happen
                End Try
            End If
        Next
        ' Start RE again
        System.Diagnostics.Process.Start(Application.ExecutablePath)
    End Sub

#Region "About"
    ''' <summary>
    ''' Returns the executing assembly's directory first, then each immediate subdirectory of its
    ''' versions folder; deeper folders are not searched.
    ''' </summary>
    Private Shared Function GetProbingPaths() As List(Of String)
        Dim probingPaths As New List(Of String)
        Dim exeDirectoryName As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)

        probingPaths.Add(exeDirectoryName)
        Dim versionsPath = exeDirectoryName & "\versions"
        If Directory.Exists(versionsPath) Then
            probingPaths.AddRange(Directory.GetDirectories(versionsPath))
        End If

        Return probingPaths
    End Function

    ''' <summary>
    ''' Maps each existing assembly file path to its assembly version. Only FileLoadException is
    ''' swallowed, so a path that fails that way is left out.
    ''' </summary>
    Private Function CollectFoundVersionPaths(ByVal paths As IEnumerable(Of String)) As Dictionary(Of String, Version)
        Dim foundVersions As New Dictionary(Of String, Version)

        For Each path As String In paths
            Dim filePath As String = path + PLUGIN_UI_ASSEMBLY

            If File.Exists(filePath) Then
                Try
                    Dim versionInfo As AssemblyName = AssemblyName.GetAssemblyName(filePath)
                    foundVersions(filePath) = versionInfo.Version
                Catch ex As FileLoadException
                    ' skip versions that fail to load
                End Try
            End If
        Next

        Return foundVersions
    End Function

    ''' <summary>
    ''' Orders by version descending, then by LastWriteTime ascending from a DirectoryInfo over the
    ''' path. With versions 2.1 and 2.3, the 2.3 path is returned. An empty dictionary gives
    ''' Nothing.
    ''' </summary>
    Private Function GetLatestVersionAssemblyPath(ByVal foundVersionPaths As Dictionary(Of String, Version)) As String
        Dim latestVersionPath = From versionPath In foundVersionPaths
                                Order By versionPath.Value Descending, New DirectoryInfo(versionPath.Key).LastWriteTime
                                Select versionPath.Key
        Return latestVersionPath.FirstOrDefault()
    End Function
#End Region 'About

#Region "Panel commands"

    ''' <summary>
    ''' Insert a transaction panel
    ''' </summary>
    ''' <param name="tt">The transaction type</param>
    ''' <param name="hasAccess">Whether current user has access</param>
    ''' <param name="disabled">Whether transactions are currently disabled</param>
    ''' <param name="message">Transaction panel text</param>
    Private Sub InsertTransactionPanel(ByVal tt As ITransactionType, ByVal hasAccess As Boolean, ByVal disabled As Boolean, ByVal message As String)

        ' Passes the type's own guid, name, image base name and pending count into the shared
        ' panel builder.
        InsertPanel(tt.Guid, tt.Name, hasAccess, tt.ImageFile, message, tt.Count, disabled)

    End Sub

    ''' <summary>
    ''' Insert options panel
    ''' </summary>
    ''' <param name="hasAccess">Whether current user has access</param>
    Private Sub InsertOptionsPanel(ByVal hasAccess As Boolean)

        ' A count of -1 suppresses the count badge. The name Options produces the id
        ' "OptionsLink", which DashboardClick matches to open options.
        InsertPanel("options", "Options", hasAccess, "options", "Set default rules for information downloaded from Luminate Online.", -1, False)

    End Sub

    ''' <summary>
    ''' Renders nothing when hasAccess is False. The img value is a base name: "options" gives
    ''' options.png plus _hover, _down and _disabled variants.
    ''' </summary>
    Private Sub InsertPanel(ByVal guid As String, ByVal name As String, ByVal hasAccess As Boolean, ByVal img As String, ByVal msg As String, ByVal count As Integer, ByVal disabled As Boolean)

        If Not hasAccess Then Exit Sub
        Dim divElm As mshtml.HTMLDivElement = moDoc.createElement("div")
        With divElm
            .className = "buttonDiv"
            If disabled Then
                ' Disabled
                .style.backgroundImage = "url(" & img & "_disabled.png)"
            Else
                ' Normal
                .style.backgroundImage = "url(" & img & ".png)"
                ' Event attributes normally specified in the <div> tag are not generated by .createElement
                ' Therefore they must be specified here for them to have effect.
                .onmouseover = "this.style.backgroundImage='url(" & img & "_hover.png)'"
                .onmousedown = "this.style.backgroundImage='url(" & img & "_down.png)'"
                .onmouseup = "this.style.backgroundImage='url(" & img & "_hover.png)'"
                .onmouseout = "this.style.backgroundImage='url(" & img & ".png)'"
            End If
        End With
        With divElm
            .id = name & "Link"
            If disabled Then
                .className += " buttonNoLink"
                ' canClick is stored as "0" or "1" and is read back by OpenTransactionPanel before
                ' it does anything.
                CType(divElm, mshtml.DispHTMLDivElement).setAttribute("canClick", "0")
            Else
                .className += " buttonLink"
                CType(divElm, mshtml.DispHTMLDivElement).setAttribute("canClick", "1")
            End If
            'Data-Retrieval
            CType(divElm, mshtml.DispHTMLDivElement).setAttribute("guid", guid)
        End With

        Dim txtDiv As mshtml.HTMLDivElement = moDoc.createElement("div")
        txtDiv.className = "textDiv"
        txtDiv.innerText = msg
        divElm.appendChild(txtDiv)

        ' The count badge appears only on enabled panels and only for counts of zero or more.
        If Not disabled AndAlso count >= 0 Then
            Dim cntDiv As mshtml.HTMLDivElement = moDoc.createElement("div")
            cntDiv.className = "countDiv"
            cntDiv.innerText = count
            divElm.appendChild(cntDiv)
        End If

        ' Build HTML with button manually since actual moDoc.createElement() does not call DashboardClick
        If moDashDiv.innerHTML Is Nothing Then
            moDashDiv.innerHTML = ""
        End If
        ' Only the markup string is kept, so the created element itself is discarded and clicks
        ' reach DashboardClick through the dashboard div. Each insert reparses all earlier panels.
        moDashDiv.innerHTML = moDashDiv.innerHTML & divElm.outerHTML
    End Sub

    ''' <summary>
    ''' Handles user clicks on dashboard panels
    ''' </summary>
    Private Function DashboardClick() As Boolean Handles moDashDiv.onclick

        Dim elm As mshtml.IHTMLElement = Nothing

        Try
            With moDoc.parentWindow
                If .event IsNot Nothing Then
                    elm = .event.srcElement
                End If
            End With
            If elm Is Nothing Then
                ' With no source element, the handler returns True without opening anything.
                Return True
            End If

            Dim html As String = Nothing
            html = elm.id
            ' Search for element with an id in the html.
            Do While String.IsNullOrWhiteSpace(html) AndAlso elm.parentElement IsNot Nothing
                elm = elm.parentElement
                html = elm.id
            Loop

            ' Len of Nothing is 0, so the handler also stops here when no ancestor had an id.
            If Len(html) = 0 Then Return False

            If html = "OptionsLink" Then
                OpenOptionsPanel()
            ElseIf elm.getAttribute("guid") IsNot Nothing AndAlso Not TypeOf elm.getAttribute("guid") Is DBNull Then
                OpenTransactionPanel(elm)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, moSC.MsgBoxCaption)
            ' Redrawing after a reported error rebuilds the panels from current state.
            moPlugin.RefreshDashboard()
        Finally
            ' Clears the overlay on every path, including a refused lock or a reported
            ' exception.
            Busy(False)
        End Try

        Cursor.Current = Cursors.Default
        Return False
    End Function

    Private Sub OpenTransactionPanel(ByVal elm As mshtml.IHTMLElement)

        Dim moItem As Object
        moItem = elm.getAttribute("canClick")
        ' The string "0" converts to False and "1" to True, so disabled panels exit here.
        If moItem Is Nothing OrElse CType(moItem, Boolean) = False Then Exit Sub
        Dim tt As ITransactionType = moPlugin.mTransactionMain.TransactionTypes.Item(CType(elm.getAttribute("guid"), String))
        If tt Is Nothing Then Exit Sub

        If Not tt.SupportsMultiUser Then
            Dim lockUser As String = Nothing
            ' A return of 0 means the lock was not granted; the user is told and nothing is
            ' processed.
            If moPlugin.GrabLock(tt.Guid, tt.Name, lockUser) = 0 Then
                MsgBox("This feature may only be used by one user at a time. " & vbNewLine & lockUser, MsgBoxStyle.Exclamation, moSC.MsgBoxCaption)
                Exit Sub
            End If
        End If

        Try
            Busy(True, "Loading " & tt.Name.ToLower)
            tt.ProcessTransactions()
        Finally
            If Not tt.SupportsMultiUser Then
                moPlugin.ReleaseLock(tt.Guid)
            End If
        End Try

        ' Refreshing here picks up changed counts after processing completes without an exception.
        moPlugin.RefreshDashboard()

    End Sub

    Private Sub OpenOptionsPanel()
        ' Only a True result from the options editor triggers a full plugin reload with an empty
        ' argument.
        If moPlugin.EditOptions() Then
            ' Re-initialize everything
            moPlugin.LoadPlugin("")
        End If
    End Sub

#End Region 'Panel commands

    Private Class AboutInfo
        Friend DisplayInHosting As Boolean = True
        Friend Getter As Func(Of Task(Of String))
    End Class
End Class
