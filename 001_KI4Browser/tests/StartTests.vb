Imports KI4Browser.Configuration

Public Class StartTests

    <Fact>
    Public Sub StartAppliesTheSavedBoundsAndClosingSavesThem()
        ' On Mono the application-data folder follows XDG_CONFIG_HOME, so the start reads and
        ' saves the file under sHome.
        Dim sHome As String = Path.Combine(Ui.Folder, "home")
        Dim sFile As String = Path.Combine(sHome, "Jalnelia-Solsanor", "KI4Browser", "KI4Browser.xml")
        Dim oSeen As Drawing.Rectangle, oArea As Drawing.Rectangle, lTabType As BrowserTabType = -1
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", sHome)
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        ' Top 5000 lies outside the working area. The expected bounds put the window 10 below the
        ' working area's top and keep left, width and height as saved.
        File.WriteAllText(sFile, "<KIBrowserConfiguration><FormMain><Top>5000</Top><Left>30</Left><Width>600</Width><Height>450</Height></FormMain></KIBrowserConfiguration>")

        ' Main runs the window's message loop. The second action runs from Ui's timer once the
        ' window is visible, and closing the window there lets Main return.
        Ui.Run(Sub() ModuleMain.Main(New String() {}),
               Sub(f)
                   oSeen = f.Bounds
                   oArea = Screen.FromControl(f).WorkingArea
                   ' A second start without arguments hands an empty list over, also while another window is open.
                   Dim oOther As New Form()
                   oOther.Show()
                   SingletonController.BrowseFirstInstance(New String() {})
                   oOther.Close()
                   lTabType = Ui.Selected(f).TabType
                   ' The window is moved before it closes, so the saved Left of 40 shows that
                   ' closing stores the current bounds and not the loaded ones.
                   f.Left = 40
                   f.Close()
               End Sub)

        Assert.Equal(New Drawing.Rectangle(30, oArea.Top + 10, 600, 450), oSeen)
        Assert.Equal(BrowserTabType.Standard, lTabType)
        Dim oSaved As Settings.FormMain = KIBrowserConfiguration.Load(sFile).FormMain
        Assert.Equal(New Integer() {oArea.Top + 10, 40, 600, 450}, New Integer() {oSaved.Top, oSaved.Left, oSaved.Width, oSaved.Height})
    End Sub

    <Fact>
    Public Sub ConfigurationThatCannotBeReadOrWrittenIsReported()
        Ui.Run(Sub()
                   Dim sBad As String = Path.Combine(Ui.Folder, "bad.xml")
                   ' A missing file gives the defaults, here width 540, without any message.
                   Assert.Equal(540, KIBrowserConfiguration.Load(Path.Combine(Ui.Folder, "none.xml")).FormMain.Width)
                   Assert.Empty(Ui.Boxes)
                   File.WriteAllText(sBad, "no xml")
                   ' A file that is not XML is reported with its path, and the defaults are
                   ' returned, so the height is 420.
                   Dim oConfiguration As KIBrowserConfiguration = KIBrowserConfiguration.Load(sBad)
                   Assert.Equal(420, oConfiguration.FormMain.Height)
                   Assert.StartsWith("Die Konfiguration '" & sBad & "' konnte nicht geladen werden.", Ui.Boxes.Single())
                   ' sBad is a file, so a folder cannot be created beneath it. Save reports this
                   ' in a box instead of throwing.
                   oConfiguration.Save(Path.Combine(sBad, "x.xml"))
                   Assert.StartsWith("Die Konfiguration '" & Path.Combine(sBad, "x.xml") & "' konnte nicht gespeichert werden.", Ui.Boxes.Last())
               End Sub)
    End Sub

End Class
