Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp

Public Class WindowTests

    <Fact>
    Public Sub AddressBarOpensAnEditedAddressAndReloadsTheSameOne()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   Dim sA As String = Ui.Page("w.html", "W", "")
                   Dim sB As String = Ui.Page("x.html", "X", "<p>x</p>")
                   f.RunCommand(Ui.Args("-b", sA))
                   ' After loading, the refresh button offers to reload the current address with
                   ' the F5 hint, and Stop is disabled because nothing is loading.
                   Assert.Equal(sA & " aktualisieren (F5)", f.tsButtonRefresh.Text)
                   Assert.False(f.tsButtonStop.Enabled)

                   f.tsTextBoxAddress.Text = sB
                   ' Once the address box differs from the page, the button offers to go to the
                   ' edited address instead.
                   Assert.Equal("Wechseln zu " & sB, f.tsButtonRefresh.Text)
                   ' Enter in the address box opens the edited address in the selected tab; label
                   ' 5 shows the one-paragraph file.
                   Ui.Raise(f.tsTextBoxAddress, "OnKeyUp", New KeyEventArgs(Keys.Enter))
                   Assert.Equal(sB, Ui.Selected(f).Browser.Url.ToString())
                   Assert.Equal("5", f.tsLabelSecurityZone.Text)

                   Ui.Page("x.html", "X", "<p>x</p><p>y</p>")
                   ' With address and page equal, the button reloads: the rewritten two-paragraph
                   ' file gives 6, and the button returns to its reload text.
                   f.tsButtonRefresh.PerformClick()
                   Assert.Equal("6", f.tsLabelSecurityZone.Text)
                   Assert.Equal(sB & " aktualisieren (F5)", f.tsButtonRefresh.Text)

                   f.tsTextBoxAddress.Text = sA
                   ' F5 on the form with an edited address opens that address in the same tab; the
                   ' URL and label 4 of the empty page show this.
                   Ui.Raise(f, "OnKeyUp", New KeyEventArgs(Keys.F5))
                   Assert.Equal(sA, Ui.Selected(f).Browser.Url.ToString())
                   Assert.Equal("4", f.tsLabelSecurityZone.Text)
                   Assert.Equal(1, f.TabControlBrowser.TabCount)
               End Sub)
    End Sub

    <Fact>
    Public Sub StatusBarFollowsTheSelectedTabAndAClickShowsTheAssemblyInfo()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   Dim sA As String = Ui.Page("s.html", "S", "<p>s</p><p>t</p>")
                   Dim sMissing As String = New Uri(Path.Combine(Ui.Folder, "missing.html")).AbsoluteUri
                   ' A click on the status bar is made while no tab exists and must not throw.
                   ClickStatusBar(f, f.tsLabelStatus)
                   f.RunCommand(Ui.Args("-b", sA))
                   f.RunCommand(Ui.Args("-b", sMissing, "group"))
                   ' A file that does not exist still ends in Complete. The zone label reads 0,
                   ' and the status text names the missing file.
                   Assert.Equal(New String() {sMissing, "0", "Complete"}, New String() {f.tsTextBoxAddress.Text, f.tsLabelSecurityZone.Text, f.tsLabelReadyState.Text})
                   Assert.Contains("missing.html", f.tsLabelStatus.Text)

                   ' Switching back to the first tab refreshes the address, the labels and the
                   ' status from that tab's browser.
                   f.TabControlBrowser.SelectedIndex = 0
                   Assert.Equal(New String() {sA, "6", "Complete", "Done"}, New String() {f.tsTextBoxAddress.Text, f.tsLabelSecurityZone.Text, f.tsLabelReadyState.Text, f.tsLabelStatus.Text})

                   ' A click on the ready-state label writes a table of assembly information into
                   ' the selected tab's document, and it includes a ChannelServices row.
                   ClickStatusBar(f, f.tsLabelReadyState)
                   Dim sBody As String = Ui.Selected(f).Browser.Document.Body.InnerHtml
                   Assert.StartsWith("<table><tr><td>Assembly Calling</td><td>", sBody)
                   Assert.Contains("ChannelServices</td><td>", sBody)
               End Sub)
    End Sub

    ''' <summary>
    ''' The events go to the StatusStrip itself, at a point 2 pixels inside the item's bounds, in
    ''' the move, down, up order of a real click.
    ''' </summary>
    Private Shared Sub ClickStatusBar(ByVal f As FormMain, ByVal oItem As ToolStripItem)
        Dim oAt As Drawing.Point = oItem.Bounds.Location + New Drawing.Size(2, 2)
        For Each sEvent As String In New String() {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
            Ui.Raise(f.StatusStrip, sEvent, New MouseEventArgs(MouseButtons.Left, 1, oAt.X, oAt.Y, 0))
        Next
    End Sub

    <Fact>
    Public Sub ActViewTabsGetTheScriptingObjectFromTheAssemblyBesideTheProgram()
        ' This is the assembly path that CreateACTRemoteObject builds beside the running program.
        Dim sAssembly As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ACTRemoteIECom.dll")
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   Dim sA As String = Ui.Page("c.html", "C", "")
                   f.RunCommand(Ui.Args("-b", sA, "contact"))
                   ' A contact tab gets an ACTApp as its ObjectForScripting, and the label shows
                   ' ACTRemote while that tab is selected.
                   Assert.Equal("ACTRemote", f.tsLabelACTRemote.Text)
                   Assert.Equal("ACTRemoteIECom.ACTApp", Ui.Selected(f).Browser.ObjectForScripting.GetType().FullName)
                   ' A Standard tab creates no object, so selecting it clears the label.
                   f.RunCommand(Ui.Args("-b", sA))
                   Assert.Equal(String.Empty, f.tsLabelACTRemote.Text)
                   Assert.Null(Ui.Selected(f).Browser.ObjectForScripting)
                   Assert.Empty(Ui.Boxes)

                   ' Moving the assembly away makes CreateInstanceFrom fail. It is moved back in
                   ' Finally, so every later test finds it.
                   File.Move(sAssembly, sAssembly & ".away")
                   Try
                       f.RunCommand(Ui.Args("-b", sA, "opportunity"))
                   Finally
                       File.Move(sAssembly & ".away", sAssembly)
                   End Try
                   ' The failure shows exactly one box naming the class and the full assembly
                   ' path, and the label stays empty.
                   Assert.Equal("Das Objekt 'ACTRemoteIECom.ACTApp' konnte nicht aus der Assembly '" & sAssembly & "' erstellt werden.", Ui.Boxes.Single())
                   Assert.Equal(String.Empty, f.tsLabelACTRemote.Text)
               End Sub)
    End Sub

    <Fact>
    Public Sub CreateMyTCPChannelReplacesARegisteredTcpChannel()
        Ui.Run(Sub()
                   Dim oOld As New TcpChannel()
                   ChannelServices.RegisterChannel(oOld, False)
                   ' A "tcp" channel is already registered. Afterwards the name still resolves,
                   ' but to a different channel object.
                   AssemblyAnalyse.CreateMyTCPChannel()
                   Dim oNew As IChannel = ChannelServices.GetChannel("tcp")
                   Assert.NotNull(oNew)
                   Assert.NotSame(oOld, oNew)
                   Assert.Empty(Ui.Boxes)
                   ' The new channel is unregistered so that later tests can register "tcp" again.
                   ChannelServices.UnregisterChannel(oNew)
               End Sub)
    End Sub

End Class
