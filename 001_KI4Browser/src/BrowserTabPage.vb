'''--------------------------------------------------------------------------------------------------------
''' <summary>The BrowserTabPage is a tab of the browser: it shows the pages of one config (its Text
''' and Name) and tab type in its own WebBrowser.</summary>
''' <remarks></remarks>
Public Class BrowserTabPage
    Inherits TabPage

    Public ReadOnly Browser As New WebBrowser
    Public ReadOnly TabType As BrowserTabType
    Private m_bRefreshPageNeeded As Boolean = False
    Private m_bACTRemoteObjectCreated As Boolean = False

    Public Sub New(ByVal sUrl As String, ByVal lBrowserTabType As BrowserTabType)
        Dim sConfig As String = New KundenInfoURLManager(sUrl).Config

        Me.Text = sConfig
        Me.Name = sConfig
        TabType = lBrowserTabType
        ' ImageListTab: 1 table, 2 contact, 3 company, 4 group, 5 opportunity
        Me.ImageIndex = lBrowserTabType + 1

        Browser.Dock = DockStyle.Fill
        Me.Controls.Add(Browser)
        If TabType <> BrowserTabType.Standard Then
            m_bACTRemoteObjectCreated = CreateACTRemoteObject()
        End If
        ' The form reads the browser's document as soon as the tab is shown.
        Browser.Navigate(My.Resources.constAboutBlankUrl)
    End Sub

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>Hands an object of the CRM's scripting bridge, from the assembly beside the program, to
    ''' the browser's scripts. Returns False, after showing the error, if it cannot be created.</summary>
    ''' <remarks></remarks>
    Private Function CreateACTRemoteObject() As Boolean
        Dim sAssembly As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, My.Resources.constACTRemoteIEComAssembly + My.Resources.constFileExtensionDll)
        Dim oError As BaseErrorMessage

        Try
            Browser.ObjectForScripting = Activator.CreateInstanceFrom(sAssembly, My.Resources.constACTRemoteClassACTApp).Unwrap()
            Return True
        Catch exp As Exception
            oError = New BaseErrorMessage
            oError.SetError(My.Resources.errUnableToCreateObjectXFromAssemblyY, My.Resources.constACTRemoteClassACTApp, sAssembly)
            oError.ShowError()
            Return False
        End Try
    End Function

    Public Sub Browse(ByVal sUrl As String, ByVal lBrowserTabType As BrowserTabType)
        If String.IsNullOrEmpty(sUrl) Then
            sUrl = My.Resources.constAboutBlankUrl
        End If
        Browser.Navigate(sUrl)
    End Sub

    Public Sub SetRefreshNeeded()
        m_bRefreshPageNeeded = True
    End Sub

    Public ReadOnly Property RefreshPageNeeded() As Boolean
        Get
            Return m_bRefreshPageNeeded
        End Get
    End Property

    Public Sub RefreshCurrentPage()
        Browser.Refresh()
        m_bRefreshPageNeeded = False
    End Sub

    Public ReadOnly Property ACTRemoteObjectCreated() As Boolean
        Get
            Return m_bACTRemoteObjectCreated
        End Get
    End Property

End Class
