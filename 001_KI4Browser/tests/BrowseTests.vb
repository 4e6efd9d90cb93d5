''' <summary>
''' Tests that drive FormMain.RunCommand with argument lists, as a second start of the program
''' passes them, and then check which tab is selected, how many tabs exist, and what the address box
''' and status labels show. Each test runs inside Ui.Run on its own STA thread and opens the window
''' through Ui.Open, so Ui.Boxes holds only the message boxes that the commands raise. Pages are
''' files written by Ui.Page. Rewriting one between commands and then reading the security-zone
''' label tells whether the browser holds the old content or the new.
''' </summary>
Public Class BrowseTests

    <Fact>
    Public Sub BrowseOpensTheUrlInTheTabOfItsConfigAndType()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   Dim sA As String = Ui.Page("a.html", "A", "<p>a</p>")
                   Dim sB As String = Ui.Page("b.html", "B", "<p>b</p><p>b</p>")
                   ' The type word comes after the URL. The tab's caption is the Config that
                   ' KundenInfoURLManager derives from the URL, which is "config" for these file
                   ' URLs.
                   f.RunCommand(Ui.Args("-b", sA, "contact"))
                   Assert.Equal(BrowserTabType.ActViewContact, Ui.Selected(f).TabType)
                   Assert.Equal("config", Ui.Selected(f).Text)
                   Assert.Equal(sA, f.tsTextBoxAddress.Text)
                   ' In these tests the zone label differs with the page's content: 4 for an empty
                   ' body, 5 for one paragraph, 6 for two. It therefore shows which version of a
                   ' page the tab holds.
                   Assert.Equal("5", f.tsLabelSecurityZone.Text)

                   ' "-browse" is the long form of "-b", and the type word matches regardless of
                   ' case. The open contact tab of the same config is therefore reused: the count
                   ' stays 1 and only its URL and content change.
                   f.RunCommand(Ui.Args("-browse", sB, "Contact"))
                   Assert.Equal(1, f.TabControlBrowser.TabCount)
                   Assert.Equal(sB, Ui.Selected(f).Browser.Url.ToString())
                   Assert.Equal("6", f.tsLabelSecurityZone.Text)

                   ' With no type word the tab is Standard, which does not match the open contact
                   ' tab, so a second tab opens and becomes the selected one.
                   f.RunCommand(Ui.Args("-b", sA))
                   Assert.Equal(2, f.TabControlBrowser.TabCount)
                   Assert.Equal(BrowserTabType.Standard, Ui.Selected(f).TabType)
                   Assert.Equal(sA, Ui.Selected(f).Browser.Url.ToString())
                   ' None of the three commands may show a message box.
                   Assert.Empty(Ui.Boxes)
               End Sub)
    End Sub

    <Fact>
    Public Sub TypeWordsChooseTheTabTypeAndItsImage()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   Dim sA As String = Ui.Page("a.html", "A", "")
                   ' Each type accepts its short word and its "detailview" form in any case. An
                   ' unknown word such as "contacts" falls back to Standard.
                   For Each oCase As KeyValuePair(Of String, BrowserTabType) In New Dictionary(Of String, BrowserTabType) From {
                       {"contactdetailview", BrowserTabType.ActViewContact}, {"COMPANY", BrowserTabType.ActViewCompany},
                       {"CompanyDetailView", BrowserTabType.ActViewCompany}, {"group", BrowserTabType.ActViewGroup},
                       {"GroupDetailView", BrowserTabType.ActViewGroup}, {"Opportunity", BrowserTabType.ActViewOpportunity},
                       {"opportunitydetailview", BrowserTabType.ActViewOpportunity}, {"contacts", BrowserTabType.Standard}}
                       f.RunCommand(Ui.Args("-b", sA, oCase.Key))
                       Assert.Equal(oCase.Value, Ui.Selected(f).TabType)
                       ' ImageIndex is the enum value plus one, as the BrowserTabPage constructor
                       ' sets it, so Standard uses the first image after the table image.
                       Assert.Equal(oCase.Value + 1, Ui.Selected(f).ImageIndex)
                   Next
                   ' Eight commands leave five tabs. The second word for company, group and
                   ' opportunity reuses the tab the first one opened, leaving contact, company,
                   ' group, opportunity and standard.
                   Assert.Equal(5, f.TabControlBrowser.TabCount)
               End Sub)
    End Sub

    <Fact>
    Public Sub KundenInfoLinksOpenATabPerConfigAndType()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   ' A kundeninfo link alone is a whole command. Its config segment "Kontakt"
                   ' names the tab, and the address box shows the link as given.
                   f.RunCommand(Ui.Args("kundeninfo://config/Kontakt"))
                   Assert.Equal("Kontakt", Ui.Selected(f).Name)
                   Assert.Equal("kundeninfo://config/Kontakt", f.tsTextBoxAddress.Text)
                   ' The scheme and the config match regardless of case, and a rubrik part in
                   ' front changes nothing, so the tab is reused. The address box shows the new
                   ' link with its scheme in lower case.
                   f.RunCommand(Ui.Args("KundenInfo://rubrik/Kunden/config/kontakt"))
                   Assert.Equal(1, f.TabControlBrowser.TabCount)
                   Assert.Equal("kundeninfo://rubrik/Kunden/config/kontakt", f.tsTextBoxAddress.Text)
                   ' The same config with type "contact" gets a tab of its own, because tabs are
                   ' matched by config and type together.
                   f.RunCommand(Ui.Args("kundeninfo://config/Kontakt", "contact"))
                   Assert.Equal(2, f.TabControlBrowser.TabCount)
                   Assert.Equal(BrowserTabType.ActViewContact, Ui.Selected(f).TabType)
                   ' With a further argument after the type word no tab opens, and the final check
                   ' shows that no box was raised either.
                   f.RunCommand(Ui.Args("kundeninfo://config/Firma", "company", "more"))
                   Assert.Equal(2, f.TabControlBrowser.TabCount)
                   Assert.Empty(Ui.Boxes)
               End Sub)
    End Sub

    <Fact>
    Public Sub ReloadPageReloadsTheMatchingTabWhenItIsSelected()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   Dim sA As String = Ui.Page("r.html", "R", "<p>0</p>")
                   f.RunCommand(Ui.Args("-b", sA))
                   ' The first tab is kept so that its reload can later be checked while another
                   ' tab is selected.
                   Dim oTab As BrowserTabPage = Ui.Selected(f)
                   ' A tab whose browser has no engine stays busy: it is closed, and the tab left selected still reloads.
                   Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", Nothing)
                   Try
                       f.RunCommand(Ui.Args("-b", sA, "group"))
                   Finally
                       ' The variable is restored in Finally, so every later tab and test gets a
                       ' working browser even if the command throws.
                       Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
                   End Try
                   ' The busy tab is reported under its caption and closed, which leaves oTab as
                   ' the only and selected tab.
                   Assert.Contains("Der Browser 'config' reagiert nicht mehr und wurde deshalb geschlossen.", Ui.Boxes)
                   Ui.Boxes.Clear()
                   ' The file is emptied first, so label 4 proves that "-r" really reloaded the
                   ' page.
                   Ui.Page("r.html", "R", "")
                   f.RunCommand(Ui.Args("-r", sA))
                   Assert.Equal("4", f.tsLabelSecurityZone.Text)
                   ' A new Standard tab for another config is opened and selected, which puts oTab
                   ' in the background.
                   f.RunCommand(Ui.Args("-b", "kundeninfo://config/Zwei"))

                   Ui.Page("r.html", "R", "<p>1</p>")
                   f.RunCommand(Ui.Args("-r", sA))
                   ' Because oTab is not selected, "-r" only marks it. Its browser still holds the
                   ' empty page, whose document has four elements.
                   Assert.True(oTab.RefreshPageNeeded)
                   Assert.Equal(4, oTab.Browser.Document.All.Count)
                   ' Selecting the marked tab reloads it at once and clears the flag; the label
                   ' then shows 5 for the one-paragraph file.
                   f.TabControlBrowser.SelectedTab = oTab
                   Assert.False(oTab.RefreshPageNeeded)
                   Assert.Equal("5", f.tsLabelSecurityZone.Text)

                   Ui.Page("r.html", "R", "<p>1</p><p>2</p>")
                   ' "-reloadpage" is the long form of "-r", and "standard" names the type
                   ' explicitly. The matching tab is selected, so it reloads straight away and
                   ' shows 6.
                   f.RunCommand(Ui.Args("-reloadpage", sA, "standard"))
                   Assert.Equal("6", f.tsLabelSecurityZone.Text)

                   ' Reloading a type or config that has no tab opens nothing, keeps the count at
                   ' 2 and shows no box.
                   f.RunCommand(Ui.Args("-r", sA, "contact"))
                   f.RunCommand(Ui.Args("-r", "kundeninfo://config/Drei"))
                   Assert.Equal(2, f.TabControlBrowser.TabCount)
                   Assert.Empty(Ui.Boxes)
               End Sub)
    End Sub

    <Fact>
    Public Sub WrongArgumentsAreReportedAndQuitCloses()
        Ui.Run(Sub()
                   Dim f As FormMain = Ui.Open()
                   ' A switch without a URL reports the missing URL, quoting the switch as typed.
                   ' "-R" shows that switches match regardless of case.
                   f.RunCommand(Ui.Args("-b"))
                   f.RunCommand(Ui.Args("-R"))
                   ' Unknown arguments are listed after a line break, joined with single spaces.
                   f.RunCommand(Ui.Args("-x", "y"))
                   Assert.Equal(New String() {
                       "Für das Kommandozeilenargument '-b' fehlt die URL.",
                       "Für das Kommandozeilenargument '-R' fehlt die URL.",
                       "Unbekannte Kommandozeilenargumente: " & Environment.NewLine & "-x y"}, Ui.Boxes)
                   ' None of the faulty commands opens a tab.
                   Assert.Equal(0, f.TabControlBrowser.TabCount)
                   ' "-Q" closes the main window, so it is no longer visible.
                   f.RunCommand(Ui.Args("-Q"))
                   Assert.False(f.Visible)
               End Sub)
    End Sub

End Class
