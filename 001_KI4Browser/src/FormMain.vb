' Main browser window that opens pages in tabs, keyed by the configuration name taken from the URL
' and a tab type, and drives them from the command line, the address box and toolbar buttons.
' Command-line words go through RunCommand to Browse or RefreshPageOnly, which find or create the
' matching BrowserTabPage and make its WebBrowser the current one. Every browser event handler
' below follows only m_oCurrentBrowser, so whichever code assigns that field decides which tab
' updates the toolbar and status bar. m_oError is shared by all commands: each public command
' clears it first and shows it at the end, so the form's Load handler must create it before the
' first command runs.
Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Partial Public Class FormMain

#Region "Private Variables"
    ''' <summary>
    ''' Tab page chosen by the last successful TrySetCurrentBrowser; Browse navigates through it.
    ''' Switching tabs updates only m_oCurrentBrowser, not this field.
    ''' </summary>
    Private m_oCurrentTabPage As BrowserTabPage
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new browser moves the Handles m_oCurrentBrowser
    ''' handlers below from the old browser to the new one. Setting it to Nothing detaches them all.
    ''' </summary>
    Private WithEvents m_oCurrentBrowser As WebBrowser
    ''' <summary>
    ''' Set when the address box gains focus and cleared by the next click, so only the first click
    ''' after focusing selects the whole address.
    ''' </summary>
    Private m_bSelectAll As Boolean = False
    ''' <summary>
    ''' Error collector shared by all commands; created in FormMain_Load before RunCommand first
    ''' uses it.
    ''' </summary>
    Private m_oError As BaseErrorMessage
    Private m_oRes As System.Resources.ResourceManager
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' When oArgs is Nothing no command runs, and only an error already present could be shown.
    ''' With no arguments an empty standard tab opens. A first word starting with "kundeninfo" is
    ''' itself the URL. Otherwise the first word is a switch, the second the URL and the third an
    ''' optional tab type.
    ''' </summary>
    Public Sub RunCommand(ByVal oArgs As System.Collections.Generic.IList(Of String))
        Dim iMax As Integer
        Dim iArg As Integer
        Dim sError As System.Text.StringBuilder

        m_oError.ClearError()
        If oArgs IsNot Nothing Then
            iMax = oArgs.Count
            ' Asuming oArgs(0) = -quit|-q|-browse|-b|-reloadpage|-r
            If iMax = 0 Then
                ' Just launch the application
                Browse(String.Empty, BrowserTabType.Standard)
            ElseIf oArgs(0).ToLower.StartsWith("kundeninfo") Then
                ' "kundeninfo…" alone opens a standard tab, and one extra word selects the tab
                ' type. Three or more words match no case, so nothing is opened and no error is
                ' set.
                Select Case oArgs.Count
                    Case 1
                        Browse(oArgs(0), BrowserTabType.Standard)
                    Case 2
                        Browse(oArgs(0), GetBrowsertTabTypeFromArgument(oArgs(1)))
                    Case Else
                End Select
            Else
                Select Case oArgs(0).ToLower
                    Case "-q", "-quit"
                        ' Close the program
                        Me.Close()
                    Case "-b", "-browse"
                        ' Valid arguments
                        '  -browse|-b
                        Select Case oArgs.Count
                            Case 1
                                m_oError.SetError(My.Resources.errMissingUrlForCommandLineArgumentX, oArgs(0))
                            Case 2
                                Browse(oArgs(1), BrowserTabType.Standard)
                            ' Any words after the third are ignored.
                            Case Else
                                Browse(oArgs(1), GetBrowsertTabTypeFromArgument(oArgs(2)))
                        End Select
                    Case "-r", "-reloadpage"
                        ' Valid arguments
                        '  -reloadpage|-r
                        Select Case oArgs.Count
                            Case 1
                                m_oError.SetError(My.Resources.errMissingUrlForCommandLineArgumentX, oArgs(0))
                            Case 2
                                RefreshPageOnly(oArgs(1), BrowserTabType.Standard)
                            Case Else
                                RefreshPageOnly(oArgs(1), GetBrowsertTabTypeFromArgument(oArgs(2)))
                        End Select
                    ' Every word is echoed back, space-separated, on a new line; for example "-x a
                    ' b" becomes a newline followed by "-x a b".
                    Case Else
                        ' Unknown arguments
                        sError = New System.Text.StringBuilder()
                        sError.Append(Environment.NewLine)
                        For iArg = 0 To oArgs.Count - 1
                            If iArg > 0 Then
                                sError.Append(" ")
                            End If
                            sError.Append(oArgs(iArg))
                        Next
                        m_oError.SetError(My.Resources.errUnkwonCommandLineArgumentsX, sError.ToString)
                End Select
            End If
        End If
        ' Errors from any branch are shown once here rather than where they arose.
        If m_oError.HasAnError Then
            m_oError.ShowError()
        End If

    End Sub

    ''' <summary>
    ''' Only refreshes a tab that is already open; it never creates one. A visible tab reloads at
    ''' once unless it is still loading. A hidden tab is only flagged, and
    ''' TabControlBrowser_SelectedIndexChanged reloads it when the user selects it.
    ''' </summary>
    Public Sub RefreshPageOnly(ByVal sUrl As String, _
                               ByVal lBrowserTabType As BrowserTabType)
        Dim oNewTabPage As BrowserTabPage

        m_oError.ClearError()

        oNewTabPage = GetBrowserTabFromUrlAndType(sUrl, lBrowserTabType)
        If oNewTabPage Is Nothing Then
            ' Browser to set
            Exit Sub
        End If

        ' Browser is already open!
        If TabControlBrowser.SelectedTab Is oNewTabPage Then
            ' m_oCurrentBrowser is the selected tab's browser here, because selecting a tab
            ' reassigns it.
            If Not (m_oCurrentBrowser.IsBusy) Then
                oNewTabPage.RefreshCurrentPage()
            End If
        Else
            ' To be refreshed when selected
            oNewTabPage.SetRefreshNeeded()
        End If

    End Sub

    ''' <summary>
    ''' If the chosen browser is still busy after TrySetCurrentBrowser, the new URL is dropped
    ''' silently.
    ''' </summary>
    Public Sub Browse(ByVal sURL As String, ByVal lBrowserTabType As BrowserTabType)
        m_oError.ClearError()

        ' On failure TrySetCurrentBrowser has already recorded the reason in m_oError.
        If Not (TrySetCurrentBrowser(sURL, lBrowserTabType)) Then
            m_oError.ShowError()
        Else
            If Not (m_oCurrentBrowser.IsBusy) Then
                m_oCurrentTabPage.Browse(sURL, lBrowserTabType)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Finds the tab for this configuration and type or adds a new one, selects it and makes it
    ''' current. It returns False, closing the tab, when its browser keeps loading after being
    ''' stopped and given about half a second to settle.
    ''' </summary>
    Private Function TrySetCurrentBrowser(ByVal sUrl As String, _
                                          ByVal lBrowserTabType As BrowserTabType) As Boolean
        Dim iPos As Integer
        Dim bOk As Boolean = False
        Dim oNewTabPage As BrowserTabPage = Nothing

        oNewTabPage = GetBrowserTabFromUrlAndType(sUrl, lBrowserTabType)
        If oNewTabPage Is Nothing Then
            ' Browser to set
            oNewTabPage = New BrowserTabPage(sUrl, lBrowserTabType)
            Me.TabControlBrowser.TabPages.Add(oNewTabPage)
        End If

        If oNewTabPage Is Nothing Then
            m_oError.SetError(My.Resources.errUnableToGetTabPageForUrlX, sUrl)
        Else
            ' Browser is already open!
            For iPos = 0 To Me.TabControlBrowser.TabPages.Count - 1
                ' Tabs match by Name, case-insensitively, and by type. Changing SelectedIndex
                ' raises TabControlBrowser_SelectedIndexChanged, which already switches
                ' m_oCurrentBrowser and may run a pending refresh.
                If (String.Compare(Me.TabControlBrowser.TabPages(iPos).Name, oNewTabPage.Name, True) = 0) And _
                   (DirectCast(Me.TabControlBrowser.TabPages(iPos), BrowserTabPage).TabType = oNewTabPage.TabType) Then
                    Me.TabControlBrowser.SelectedIndex = iPos
                    Exit For
                End If
            Next

            m_oCurrentTabPage = oNewTabPage
            m_oCurrentBrowser = oNewTabPage.Browser

            ' Stopping a page that is still loading makes room for the new navigation. The
            ' DoEvents calls let the control process the stop before IsBusy is checked again.
            If m_oCurrentBrowser.IsBusy Then
                m_oCurrentBrowser.Stop()
                Application.DoEvents()
                System.Threading.Thread.Sleep(500)
                Application.DoEvents()

                If m_oCurrentBrowser.IsBusy Then
                    m_oError.SetError(My.Resources.msgBrowserXStoppedRespondingAndWasThereForClosed, oNewTabPage.Text)
                    ' Cleared first: the removal selects another tab, whose browser becomes the current one.
                    m_oCurrentTabPage = Nothing
                    m_oCurrentBrowser = Nothing
                    ' Removes the tab at SelectedIndex, which the loop above moved to this page
                    ' when its name and type matched.
                    Me.TabControlBrowser.TabPages.RemoveAt(Me.TabControlBrowser.SelectedIndex)
                    Exit Function
                End If
            End If
            bOk = True
        End If

        Return bOk

    End Function

    ''' <summary>
    ''' Tabs are keyed by the Config value KundenInfoURLManager derives from the URL, compared
    ''' case-insensitively with the tab's Text, plus the tab type. The first match wins, and Nothing
    ''' means no such tab is open.
    ''' </summary>
    Private Function GetBrowserTabFromUrlAndType(ByVal sUrl As String, _
                                                 ByVal lBrowserTabType As BrowserTabType) As BrowserTabPage
        Dim oBrowserTab As BrowserTabPage = Nothing
        Dim oRetVal As BrowserTabPage = Nothing
        Dim oUrlManager As KundenInfoURLManager = Nothing

        oUrlManager = New KundenInfoURLManager(sUrl)

        For Each oBrowserTab In Me.TabControlBrowser.TabPages
            If (String.Compare(oBrowserTab.Text, oUrlManager.Config, True) = 0) And _
               (oBrowserTab.TabType = lBrowserTabType) Then
                oRetVal = oBrowserTab
                Exit For
            End If
        Next

        Return oRetVal

    End Function

    ''' <summary>
    ''' Matching ignores case and accepts a long or short form; "Company" and "companydetailview"
    ''' both give ActViewCompany. Any other word gives Standard, so an unknown type never raises an
    ''' error.
    ''' </summary>
    Private Function GetBrowsertTabTypeFromArgument(ByVal sArg As String) As BrowserTabType
        If String.IsNullOrEmpty(sArg) Then
            ' By default, we load standart browser tabs.
            Return BrowserTabType.Standard
        End If
        Select Case sArg.ToLower
            Case "contactdetailview", "contact"
                Return BrowserTabType.ActViewContact
            Case "companydetailview", "company"
                Return BrowserTabType.ActViewCompany
            Case "groupdetailview", "group"
                Return BrowserTabType.ActViewGroup
            Case "opportunitydetailview", "opportunity"
                Return BrowserTabType.ActViewOpportunity
            Case Else
                Return BrowserTabType.Standard
        End Select
    End Function

    Private Sub ValidateControls()
        ' While the form is hidden, the toolbar and status bar are not updated. When the form is
        ' visible, m_oCurrentBrowser must be set; the element count waits for its Document.
        If Me.Visible = False Then
            Exit Sub
        End If

        ' Stop is usable only while a page loads, and the address box is locked for the same span.
        Me.tsButtonStop.Enabled = m_oCurrentBrowser.IsBusy

        ' Resets the refresh button, which tsTextBoxAddress_TextChanged turns into a "switch to"
        ' arrow after an edit.
        Me.tsButtonRefresh.Image = My.Resources.imgBrowserTabRefresh
        Me.tsButtonRefresh.Text = String.Format(My.Resources.msgRefreshWithF5, Me.tsTextBoxAddress.Text)

        ' This label shows the number of elements in the current document, not a security zone.
        If m_oCurrentBrowser.Document IsNot Nothing Then Me.tsLabelSecurityZone.Text = m_oCurrentBrowser.Document.All.Count.ToString
        Me.tsLabelReadyState.Text = m_oCurrentBrowser.ReadyState.ToString
        Me.tsTextBoxAddress.Enabled = Not (m_oCurrentBrowser.IsBusy)

        tsLabelACTRemote.Text = String.Empty
        If (TabControlBrowser.SelectedTab IsNot Nothing) Then
            ' The label appears only when the selected tab has created its ACTRemote object.
            If (DirectCast(TabControlBrowser.SelectedTab, BrowserTabPage).ACTRemoteObjectCreated) Then
                tsLabelACTRemote.Text = "ACTRemote"
            End If
        End If
    End Sub

#End Region

#Region "Events Browser"

    Private Sub m_oCurrentBrowser_ClientSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oCurrentBrowser.ClientSizeChanged

    End Sub

    ''' <summary>
    ''' Puts the final URL into the address box and returns keyboard focus to the page once loading
    ''' ends.
    ''' </summary>
    Private Sub m_oCurrentBrowser_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles m_oCurrentBrowser.DocumentCompleted
        If m_oCurrentBrowser Is Nothing = False Then
            If m_oCurrentBrowser.Url Is Nothing = False Then
                Me.tsTextBoxAddress.Text = m_oCurrentBrowser.Url.ToString
            End If
            ValidateControls()
            m_oCurrentBrowser.Focus()
        End If
    End Sub

    Private Sub m_oCurrentBrowser_DocumentTitleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oCurrentBrowser.DocumentTitleChanged
        If m_oCurrentBrowser Is Nothing = False AndAlso _
           m_oCurrentBrowser.Document Is Nothing = False AndAlso _
           String.IsNullOrEmpty(m_oCurrentBrowser.Document.Title) = False Then
            ' The page title is used when it is not empty; otherwise the product display name is
            ' used.
            Me.Text = m_oCurrentBrowser.Document.Title & " - Browser"
        Else
            Me.Text = My.Resources.constProductDisplayName & " - Browser"
        End If
        ValidateControls()
    End Sub

    Private Sub m_oCurrentBrowser_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oCurrentBrowser.LocationChanged
        If m_oCurrentBrowser Is Nothing = False Then
            If m_oCurrentBrowser.Url Is Nothing = False Then
                Me.tsTextBoxAddress.Text = m_oCurrentBrowser.Url.ToString
            End If
            ValidateControls()
        End If
    End Sub

    Private Sub m_oCurrentBrowser_Navigated(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatedEventArgs) Handles m_oCurrentBrowser.Navigated
        ValidateControls()
    End Sub

    Private Sub m_oCurrentBrowser_Navigating(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserNavigatingEventArgs) Handles m_oCurrentBrowser.Navigating
        ValidateControls()
    End Sub

    ''' <summary>
    ''' Mirrors the browser's status text into the status bar.
    ''' </summary>
    Private Sub m_oCurrentBrowser_StatusTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_oCurrentBrowser.StatusTextChanged
        If m_oCurrentBrowser Is Nothing = False Then
            tsLabelStatus.Text = m_oCurrentBrowser.StatusText
            ValidateControls()
        End If
    End Sub

#End Region

#Region "Events"
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim oScreen As Screen
        Dim oRes As Configuration.Settings.FormMain

        m_oError = New BaseErrorMessage

        ' Runs before the window position is restored, so commands act while the form is still
        ' being loaded.
        RunCommand(My.Application.CommandLineArgs)
        ' Position od the form
        oRes = ModuleMain.g_oConfiguration.FormMain
        Me.Top = oRes.Top
        Me.Left = oRes.Left
        oScreen = System.Windows.Forms.Screen.FromControl(Me)
        If oScreen Is Nothing Then
            Me.Top = 10
            Me.Left = 10
        Else
            ' Only the top-left corner is checked against the working area. For example, a saved
            ' Top of -500 on a screen whose working area starts at 0 becomes 10.
            If Me.Top < oScreen.WorkingArea.Top Or Me.Top > oScreen.WorkingArea.Bottom Then
                Me.Top = oScreen.WorkingArea.Top + 10
            End If
            If Me.Left < oScreen.WorkingArea.Left Or Me.Left > oScreen.WorkingArea.Right Then
                Me.Left = oScreen.WorkingArea.Left + 10
            End If
        End If
        ' Size is restored as saved, with no check against the screen size.
        Me.Width = oRes.Width
        Me.Height = oRes.Height

        ' Clear memory
        oRes = Nothing

    End Sub

    Private Sub FormMain_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' A maximized or minimized window is returned to Normal, and DoEvents lets that change be
        ' processed before the form closes.
        If (ModuleMain.frmMain.WindowState = FormWindowState.Maximized) Or (ModuleMain.frmMain.WindowState = FormWindowState.Minimized) Then
            ModuleMain.frmMain.WindowState = FormWindowState.Normal
            Application.DoEvents()
        End If
    End Sub

    Private Sub FormMain_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        Select Case e.KeyCode
            ' F5 takes the same path as a click on the refresh button.
            Case Keys.F5
                ' Refresh
                tsButtonRefresh.PerformClick()
        End Select
    End Sub

    Private Sub tsTextBoxAddress_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTextBoxAddress.Click
        If m_bSelectAll Then
            Me.tsTextBoxAddress.SelectAll()
            m_bSelectAll = False
        End If
    End Sub

    Private Sub tsTextBoxAddress_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTextBoxAddress.GotFocus
        m_bSelectAll = True
    End Sub

    Private Sub tsTextBoxAddress_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tsTextBoxAddress.KeyUp
        ' Typed addresses always open as a Standard tab.
        If e.KeyCode = Keys.Enter Then
            Browse(Me.tsTextBoxAddress.Text, BrowserTabType.Standard)
        End If
    End Sub

    ''' <summary>
    ''' Any edit turns the refresh button into a "switch to" button for the typed text until
    ''' ValidateControls or a click resets it.
    ''' </summary>
    Private Sub tsTextBoxAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsTextBoxAddress.TextChanged
        Me.tsButtonRefresh.Image = My.Resources.imgArrowRightBlue
        Me.tsButtonRefresh.Text = String.Format(My.Resources.msgSwitchToX, Me.tsTextBoxAddress.Text)
    End Sub

    Private Sub tsButtonRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsButtonRefresh.Click
        If m_oCurrentBrowser Is Nothing = False Then
            ' The comparison is case-sensitive, so an address that differs from the current URL
            ' only by case is opened again through Browse instead of being refreshed.
            If m_oCurrentBrowser.Url IsNot Nothing AndAlso String.Compare(Me.tsTextBoxAddress.Text, m_oCurrentBrowser.Url.ToString, False) = 0 Then
                m_oCurrentBrowser.Refresh()
            Else
                Browse(Me.tsTextBoxAddress.Text, BrowserTabType.Standard)
            End If

            Me.tsButtonRefresh.Image = My.Resources.imgBrowserTabRefresh
            Me.tsButtonRefresh.Text = String.Format(My.Resources.msgRefreshWithF5, Me.tsTextBoxAddress.Text)
        End If
    End Sub

    Private Sub tsButtonStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsButtonStop.Click
        If Not (m_oCurrentBrowser Is Nothing) Then
            m_oCurrentBrowser.Stop()
        End If
    End Sub

    Private Sub ToolStrip_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToolStrip.SizeChanged
        ' The address box takes all width not used by the two buttons, less a 4-pixel margin; a
        ' 600-pixel strip with 80- and 24-pixel buttons leaves 492.
        Me.tsTextBoxAddress.Width = Me.ToolStrip.DisplayRectangle.Width - Me.tsButtonRefresh.Width - Me.tsButtonStop.Width - 4
    End Sub

    ''' <summary>
    ''' Runs both on user clicks and when code changes SelectedIndex. Reassigning m_oCurrentBrowser
    ''' here moves the browser event handlers to the newly shown tab.
    ''' </summary>
    Private Sub TabControlBrowser_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControlBrowser.SelectedIndexChanged
        Dim oNewPage As BrowserTabPage

        oNewPage = DirectCast(Me.TabControlBrowser.SelectedTab, BrowserTabPage)
        ' There is no selected tab, for example after the last tab is removed.
        If oNewPage Is Nothing Then
            Exit Sub
        End If
        m_oCurrentBrowser = oNewPage.Browser

        tsLabelStatus.Text = m_oCurrentBrowser.StatusText
        If m_oCurrentBrowser.Url Is Nothing = False Then
            Me.tsTextBoxAddress.Text = m_oCurrentBrowser.Url.ToString
        End If
        ValidateControls()

        ' Refresh page if needed!
        If oNewPage.RefreshPageNeeded Then
            oNewPage.RefreshCurrentPage()
        End If
    End Sub


    Private Sub StatusStrip_ItemClicked(ByVal sender As Object, _
                                        ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles StatusStrip.ItemClicked
        ' A click on any status item replaces the page body with a table. Each tab character
        ' starts a new cell and each CRLF starts a new row, so "A", tab, "B", CRLF, "C" gives two
        ' rows.
        ' Without a tab or its document there is no page to show the table in.
        If m_oCurrentBrowser IsNot Nothing AndAlso m_oCurrentBrowser.Document IsNot Nothing Then
            m_oCurrentBrowser.Document.Body.InnerHtml = "<table><tr><td>" & AssemblyAnalyse.GetAssemblyInfo().Replace(vbTab, "</td><td>").Replace(vbCrLf, "</td></tr><tr><td>") & "</td></tr></table>"
        End If
    End Sub

    ''' <summary>
    ''' Looks up the channel registered under the name "tcp" and casts it only when its runtime type
    ''' name is TcpChannel, ignoring case. No channel is registered or configured here.
    ''' </summary>
    Public Sub CreateMyTCPChannel()
        Dim oChannel As System.Runtime.Remoting.Channels.IChannel
        Dim oTCPChannel As TcpChannel

        oChannel = ChannelServices.GetChannel("tcp")
        If Not (oChannel Is Nothing) AndAlso String.Compare(oChannel.GetType.ToString, "System.Runtime.Remoting.Channels.Tcp.TcpChannel", True) = 0 Then
            oTCPChannel = DirectCast(oChannel, TcpChannel)
        End If
    End Sub

#End Region

End Class
