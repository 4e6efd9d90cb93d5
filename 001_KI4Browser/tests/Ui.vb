Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs a test's steps on a UI thread of their own, with the browser engine stand-in, and opens the
''' main window as ModuleMain does. Each message box is closed as it opens and its text kept in Boxes.
''' </summary>
Friend Class Ui

    Public Shared ReadOnly Boxes As New List(Of String)
    Public Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "ki4-" & Path.GetRandomFileName())
    Private Shared m_oWhenShown As Action(Of FormMain)

    Shared Sub New()
        Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
        Directory.CreateDirectory(Folder)
    End Sub

    ''' <summary>Runs oSteps; oWhenShown, if given, runs once the main window is shown, from the
    ''' message loop (as when ModuleMain.Main runs the window).</summary>
    Public Shared Sub Run(ByVal oSteps As Action, Optional ByVal oWhenShown As Action(Of FormMain) = Nothing)
        Dim oError As Exception = Nothing
        Dim oThread As New Thread(Sub()
                                      Dim oTimer As New Windows.Forms.Timer With {.Interval = 50}
                                      AddHandler oTimer.Tick, AddressOf Tick
                                      oTimer.Start()
                                      Try
                                          oSteps()
                                      Catch ex As Exception
                                          oError = ex
                                      End Try
                                      oTimer.Dispose()
                                      If ModuleMain.frmMain IsNot Nothing Then ModuleMain.frmMain.Dispose()
                                  End Sub)
        Boxes.Clear()
        m_oWhenShown = oWhenShown
        ModuleMain.frmMain = Nothing
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.Start()
        Assert.True(oThread.Join(60000), "The UI thread did not end.")
        If oError IsNot Nothing Then Throw New Exception(oError.ToString(), oError)
    End Sub

    Private Shared Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim aBoxes As List(Of Form) = Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType().Name = "MessageBoxForm").ToList()
        For Each oBox As Form In aBoxes
            Boxes.Add(CStr(oBox.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(oBox)))
            oBox.Close()
        Next
        ' A box shown while the window loads runs its own loop: the window counts as shown once no
        ' box is open.
        If aBoxes.Count = 0 AndAlso m_oWhenShown IsNot Nothing AndAlso ModuleMain.frmMain IsNot Nothing AndAlso ModuleMain.frmMain.Visible Then
            Dim oWhenShown As Action(Of FormMain) = m_oWhenShown
            m_oWhenShown = Nothing
            oWhenShown(ModuleMain.frmMain)
        End If
    End Sub

    ''' <summary>Shows the main window as ModuleMain does; its own start reports the test host's
    ''' arguments, and Boxes is cleared of that.</summary>
    Public Shared Function Open() As FormMain
        ModuleMain.g_oConfiguration = New Configuration.KIBrowserConfiguration
        ModuleMain.frmMain = New FormMain()
        ModuleMain.frmMain.Show()
        Application.DoEvents()
        Boxes.Clear()
        Return ModuleMain.frmMain
    End Function

    ''' <summary>Writes a page with the given title and body into the test folder and returns its URL.</summary>
    Public Shared Function Page(ByVal sName As String, ByVal sTitle As String, ByVal sBody As String) As String
        Dim sFile As String = Path.Combine(Folder, sName)
        File.WriteAllText(sFile, "<html><head><title>" & sTitle & "</title></head><body>" & sBody & "</body></html>")
        Return New Uri(sFile).AbsoluteUri
    End Function

    ''' <summary>Raises an event of oTarget (a control or tool strip item) as a user's key or mouse does,
    ''' by its On… method, e.g. OnKeyUp.</summary>
    Public Shared Sub Raise(ByVal oTarget As Object, ByVal sOnEvent As String, ByVal oArgs As EventArgs)
        oTarget.GetType().GetMethod(sOnEvent, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, New Type() {oArgs.GetType()}, Nothing).Invoke(oTarget, New Object() {oArgs})
    End Sub

    Public Shared Function Selected(ByVal f As FormMain) As BrowserTabPage
        Return DirectCast(f.TabControlBrowser.SelectedTab, BrowserTabPage)
    End Function

    Public Shared Function Args(ByVal ParamArray aArgs() As String) As List(Of String)
        Return aArgs.ToList()
    End Function

End Class
