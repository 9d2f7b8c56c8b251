Imports iGrid

''' <summary>
''' Loading the add-in (ribbons) and starting the grid (the licence check, the dockable window).
''' </summary>
Public Class StartTests
    Inherits AddInTest

    ''' <summary>
    ''' The buttons on the NORVIBEX tabs of a ribbon.
    ''' </summary>
    Private Function NorvibexButtons(ByVal ribbon As String) As List(Of Inventor.ControlDefinition)
        ' Collects command definitions from each panel of every tab whose display name matches
        ' without regard to case. Controls without a definition are skipped.
        Dim buttons As New List(Of Inventor.ControlDefinition)
        For Each tab As Inventor.RibbonTab In App.UserInterfaceManager.Ribbons.Item(ribbon).RibbonTabs
            If tab.DisplayName.ToLower <> "norvibex" Then Continue For
            For Each panel As Inventor.RibbonPanel In tab.RibbonPanels
                buttons.AddRange(panel.CommandControls.Cast(Of Inventor.CommandControl).Select(Function(c) c.ControlDefinition).Where(Function(d) d IsNot Nothing))
            Next
        Next
        Return buttons
    End Function

    ''' <summary>
    ''' "tab/button" of the ribbon's only NORVIBEX tab and its only button.
    ''' </summary>
    Private Function TabAndButton(ByVal ribbon As String) As String
        ' Single throws when the ribbon has no matching tab or more than one, and likewise for
        ' buttons, so every call also checks against duplicates.
        Dim tab As Inventor.RibbonTab = App.UserInterfaceManager.Ribbons.Item(ribbon).RibbonTabs.Cast(Of Inventor.RibbonTab).Single(Function(t) t.DisplayName.ToLower = "norvibex")
        Return tab.InternalName & "/" & NorvibexButtons(ribbon).Single.DisplayName
    End Function

    ''' <summary>
    ''' A click on the button in the Part ribbon, as the host program does it.
    ''' </summary>
    Private Sub PressButton()
        ' Execute runs the button's command as a click would; Single requires exactly one button.
        NorvibexButtons("Part").Single.Execute()
    End Sub

    <Fact>
    Public Sub ButtonOnNorvibexTabOfEachRibbonAlsoAfterReset()
        Activate()
        Assert.Equal("id_assTabGrid/iProperty Grid", TabAndButton("Assembly"))
        Assert.Equal("id_prtTabGrid/iProperty Grid", TabAndButton("Part"))
        Assert.Equal("id_drwTabGrid/iProperty Grid", TabAndButton("Drawing"))
        ' After a ribbon reset the button is put back on the Drawing ribbon.
        App.UserInterfaceManager.ResetRibbonInterface()
        Assert.Equal("id_drwTabGrid/iProperty Grid", TabAndButton("Drawing"))
    End Sub

    <Fact>
    Public Sub ExistingNorvibexTabIsReused()
        ' A tab whose name differs only in case, added before loading, is reused. A second tab
        ' would make Single in TabAndButton fail.
        App.UserInterfaceManager.Ribbons.Item("Part").RibbonTabs.Add("Norvibex", "id_ownTab", "{0}")
        Activate()
        Assert.Equal("id_ownTab/iProperty Grid", TabAndButton("Part"))
    End Sub

    <Fact>
    Public Sub ButtonRefusedWithoutLicenceFiles()
        Activate()
        Part.Activate()
        ' Without licence files no message is shown: the grid stays unstarted, no window exists
        ' and Visible is stored as False.
        Assert.Empty(ClosingMessageBoxes(AddressOf PressButton))
        Assert.False(IsStarted)
        Assert.Null(oWindow)
        Assert.Equal("False", Settings.GetValue("OPTIONS", "Visible"))
    End Sub

    <Fact>
    Public Sub GridLeftOpenStartsAgainThroughTheCheck()
        ' A stored Visible of True makes loading start the grid through the same check as the
        ' button. A wrong host version is therefore reported both on load and on press.
        Settings.SetValue("OPTIONS", "Visible", "True")
        App.SoftwareVersion.DisplayVersion = "2017"
        Assert.Equal({"Falsche Softwareversion"}, ClosingMessageBoxes(AddressOf Activate))
        Assert.False(IsStarted)
        Assert.Equal({"Falsche Softwareversion"}, ClosingMessageBoxes(AddressOf PressButton))
    End Sub

    <Fact>
    Public Sub WindowOpensBehindTheCheckAndHidingItStoresFalse()
        Settings.SetValue("OPTIONS", "Visible", "True")
        StartGrid(Part)
        Assert.True(oWindow.Visible)
        Assert.Equal("iPropertys", oWindow.Text)
        Assert.Same(oWindow, Grid.Parent)
        ' Closing the dockable window hides it, marks the grid as not started and stores Visible
        ' as False.
        oWindow.Close()
        Assert.False(oWindow.Visible)
        Assert.False(IsStarted)
        Assert.Equal("False", Settings.GetValue("OPTIONS", "Visible"))
    End Sub
End Class
