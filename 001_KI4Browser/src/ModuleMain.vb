Module ModuleMain

#Region "Global vars for this application"

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The g_oConfiguration contains an instance of the class that holds
    ''' informationen about the configuration.</summary>
    ''' <remarks></remarks>
    Public g_oConfiguration As KI4Browser.Configuration.KIBrowserConfiguration

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The frmMain contains a reference to the main form of this application.</summary>
    ''' <remarks></remarks>
    Public frmMain As FormMain

#End Region

    Public Delegate Sub delOneString(ByVal sValue As String)

    '''--------------------------------------------------------------------------------------------------------
    ''' <summary>The Main-Procedure is the starting point for all .Net applications.</summary>
    ''' <remarks></remarks>
    <STAThread()> _
    Sub Main(ByVal Args As String())

        Application.EnableVisualStyles()

        Dim sFile As String = String.Empty
        Dim sCmd As String


        'Get the configuration-persistence-filepath
        sFile = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), My.Resources.constPrefSubFolderProducer)
        sFile = System.IO.Path.Combine(sFile, My.Resources.constPrefSubFolderProduct)
        sFile = System.IO.Path.Combine(sFile, My.Resources.constPrefFile)

        If SingletonController.IamFirst(AddressOf myReceive) Then
            'First instance - Show application window
            g_oConfiguration = KI4Browser.Configuration.KIBrowserConfiguration.Load(sFile)

            'Arguments match a command?
            If Not Args Is Nothing AndAlso Args.Length > 1 Then
                sCmd = Args(0).ToLower()

                If sCmd = "-r" Then
                    Exit Sub

                ElseIf sCmd = "-reloadpage" Then
                    'Ignore this command.
                    'This function is solely to reload the page when the 
                    'ScriptEngine woke up from sleep and the user wants access to the program.
                    'As the script engine did not commit any changes he doesn't need
                    'to reload the whole session.
                    Exit Sub

                End If

            End If

            Try
                'Show the main Form
                frmMain = New FormMain()
                frmMain.Text = My.Resources.constProductDisplayName + " - Browser"
                Application.Run(frmMain)
            Catch exp As Exception
                MsgBox(My.Resources.errInApplication + vbCrLf + exp.Message)
            End Try

            'Now update the configuration and store that thing
            If Not frmMain Is Nothing Then
                With g_oConfiguration.FormMain
                    .Top = frmMain.Top
                    .Left = frmMain.Left
                    .Width = frmMain.Width
                    .Height = frmMain.Height
                End With
            End If

            'The g_oConfiguration contains the current frmMain's location
            g_oConfiguration.Save(sFile)

        Else
            'This is not the first instance. So we should send our parameters to the first one.
            SingletonController.Send(Args)

        End If

        SingletonController.Cleanup()

    End Sub

    Public Sub myReceive(ByVal Args() As String)
        'Show the first instance of this program.
        SingletonController.ShowFirstInstance()

        'Send all parameters there to run
        SingletonController.BrowseFirstInstance(Args)
    End Sub

End Module
