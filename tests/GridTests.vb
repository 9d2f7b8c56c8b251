Imports System.IO
Imports DevComponents.AdvTree
Imports iGrid

''' <summary>
''' The grid window's jobs, driven through its own handlers with the stand-in's documents.
''' </summary>
Public Class GridTests
    Inherits AddInTest

    Private Const Summary As String = "Summary Information"
    Private Const Tracking As String = "Design Tracking Properties"
    Private Const Custom As String = "User Defined Properties"

    <Fact>
    Public Sub GridShowsPropertySetsWithSortedRowsAndTheAddButton()
        StartGrid(Part)
        ' The top level shows four groups in the document's property-set order, not sorted. The
        ' summary set comes first and the custom set last.
        Assert.Equal({Summary, "Document Summary Information", Tracking, Custom}, Texts(Grid.PropertyTree.Nodes))
        Assert.Equal({"Part Number", "Description", "Material"}, Texts(Group(Tracking).Nodes))
        ' A view rebuilt from a group's Tag keeps the document's order; ReadProps itself sorts.
        Grid.ReadProps(Grid.GetPropSet(Part))
        Assert.Equal({"Description", "Material", "Part Number"}, Texts(Group(Tracking).Nodes))
        ' Cells(1) is the value column of a property row; the row itself is found by its name.
        Assert.Equal("P-100", Row(Tracking, "Part Number").Cells(1).Text)
        ' Only the custom group hosts the add button, in its value cell. The next line checks that
        ' no cell of the summary group hosts any control.
        Assert.Same(Grid.GlassButton1, Group(Custom).Cells(1).HostedControl)
        Assert.Null(Group(Summary).Cells.Cast(Of Cell).FirstOrDefault(Function(c) c.HostedControl IsNot Nothing))
    End Sub

    <Fact>
    Public Sub GridFollowsDocumentActivation()
        StartGrid(Part)
        ' Activating another document, with no further call into the grid, must be enough to show
        ' that document's properties. The title below belongs to the drawing.
        Drawing.Activate()
        Assert.Equal("Frame drawing", Row(Summary, "Title").Cells(1).Text)
    End Sub

    <Fact>
    Public Sub SelectedOccurrencesAreShownAndMerged()
        StartGrid(Assembly)
        ' Selecting one occurrence makes its part the shown document in place of the active
        ' assembly.
        Occurrences(1)
        Assert.Same(Part, SelDoc)
        Assert.Equal("Bracket", Row(Summary, "Title").Cells(1).Text)
        ' With two occurrences selected, a property whose values differ shows "<variiert>". Cost
        ' is equal in both parts, so it shows its common value 12.
        Occurrences(1, 2)
        Assert.Equal(2, MultiSelDocs.Length)
        Assert.Equal("<variiert>", Row(Summary, "Title").Cells(1).Text)
        Assert.Equal("<variiert>", Row(Tracking, "Part Number").Cells(1).Text)
        Assert.Equal("12", Row(Custom, "Cost").Cells(1).Text)
        ' Clearing the selection falls back to the active assembly as the shown document.
        Assembly.SelectSet.Clear()
        Assert.Same(Assembly, SelDoc)
        Assert.Equal("Frame", Row(Summary, "Title").Cells(1).Text)
    End Sub

    <Fact>
    Public Sub EditWritesTheValueToEachDocumentAndWarnsForAStandardPart()
        StartGrid(Part)
        ' An edit in the value cell is written into the part's property set.
        Edit(Row(Summary, "Title").Cells(1), "Bracket 2")
        Assert.Equal("Bracket 2", Prop(Part, Summary, "Title"))

        Assembly.Activate()
        ' Three occurrences, the bolt among them. The value goes to the other two parts, one
        ' warning names the bolt, and the bolt's title is left as it was.
        Occurrences(3, 1, 2)
        ' The edit runs inside ClosingMessageBoxes, so the warning box is closed and its text
        ' collected instead of blocking the test.
        Dim messages As List(Of String) = ClosingMessageBoxes(Sub() Edit(Row(Summary, "Title").Cells(1), "Frame part"))
        Assert.Equal({"bolt.ipt ist ein Normteil"}, messages)
        Assert.Equal("Frame part", Prop(Part, Summary, "Title"))
        Assert.Equal("Frame part", Prop(Plate, Summary, "Title"))
        Assert.Equal("Bolt", Prop(Bolt, Summary, "Title"))
    End Sub

    <Fact>
    Public Sub EditIsRefusedForMissingWriteProtectedAndStandardFiles()
        StartGrid(Bolt)
        ' Each refusal raises exactly one box, in turn for a standard part, a read-only file and a
        ' file deleted from disk.
        Assert.Equal({"bolt.ipt ist ein Normteil"}, ClosingMessageBoxes(Sub() Edit(Row(Summary, "Title").Cells(1), "x")))
        Part.Activate()
        File.SetAttributes("part.ipt", FileAttributes.ReadOnly)
        Assert.Equal({"part.ipt ist schreibgeschützt"}, ClosingMessageBoxes(Sub() Edit(Row(Summary, "Title").Cells(1), "x")))
        ' The read-only flag is cleared first because File.Delete fails on a read-only file.
        File.SetAttributes("part.ipt", FileAttributes.Normal)
        File.Delete("part.ipt")
        Assert.Equal({"Datei: part.ipt ist nicht vorhanden"}, ClosingMessageBoxes(Sub() Edit(Row(Summary, "Title").Cells(1), "x")))
        ' None of the three refused edits changed a title in the documents.
        Assert.Equal("Bracket", Prop(Part, Summary, "Title"))
        Assert.Equal("Bolt", Prop(Bolt, Summary, "Title"))
    End Sub

    <Fact>
    Public Sub SearchShowsNamesByPrefixAndAnEmptyBoxRestoresTheView()
        StartGrid(Part)
        ' The search matches the start of a name without regard to case. "pA" keeps only Part
        ' Number, expands its group and leaves the summary group collapsed.
        Grid.tbSearch.Text = "pA"
        Assert.Equal({"Part Number"}, Texts(Group(Tracking).Nodes))
        Assert.True(Group(Tracking).Expanded)
        Assert.False(Group(Summary).Expanded)
        ' Clearing the box gives the group all its rows back in document order and collapses it
        ' again.
        Grid.tbSearch.Text = ""
        Assert.Equal({"Part Number", "Description", "Material"}, Texts(Group(Tracking).Nodes))
        Assert.False(Group(Tracking).Expanded)
        ' No expand state at all: the empty box still gives each group its full list back.
        ExpArray = Nothing
        Grid.tbSearch.Text = "pA"
        Grid.tbSearch.Text = ""
        Assert.Equal({"Part Number", "Description", "Material"}, Texts(Group(Tracking).Nodes))
    End Sub

    <Fact>
    Public Sub FavouritesFromTheMenuFilterTheGridAndAreStored()
        StartGrid(Part)
        ' A right click on a row that is not yet a favourite offers to add it. The delete item
        ' stays hidden on this summary row.
        MouseDown(Row(Summary, "Title"), MouseButtons.Right)
        Assert.Equal("zu Favoriten hinzufügen", Grid.FavoritenToolStripMenuItem.Text)
        Assert.False(Grid.PropertyLöschenToolStripMenuItem.Visible)
        Handler(Grid, "FavoritenToolStripMenuItem_Click", Grid.FavoritenToolStripMenuItem, EventArgs.Empty)
        ' Favourites are stored as one comma-separated value under FAVORITEN/Favoriten.
        Assert.Contains("Title", Settings.GetValue("FAVORITEN", "Favoriten").Split(","c))

        ' Checking the box stores the filter state and leaves only favourite rows. A group with no
        ' favourite stays in the tree, empty.
        Grid.CheckBoxX1.Checked = True
        Assert.Equal("True", Settings.GetValue("FAVORITEN", "Visible"))
        Assert.Equal({"Title"}, Texts(Group(Summary).Nodes))
        Assert.Empty(Texts(Group(Tracking).Nodes))

        ' On a row that is already a favourite, the same menu item offers removal, and its click
        ' takes the name out of the stored list.
        MouseDown(Row(Summary, "Title"), MouseButtons.Right)
        Assert.Equal("aus Favoriten entfernen", Grid.FavoritenToolStripMenuItem.Text)
        Handler(Grid, "FavoritenToolStripMenuItem_Click", Grid.FavoritenToolStripMenuItem, EventArgs.Empty)
        Assert.DoesNotContain("Title", Settings.GetValue("FAVORITEN", "Favoriten").Split(","c))
        ' Closes the menu opened by the right click before the next step.
        Grid.mnu.Close()

        ' With no favourites list at all, the first one can still be added from the menu.
        Grid.CheckBoxX1.Checked = False
        FavArray = Nothing
        MouseDown(Row(Tracking, "Description"), MouseButtons.Right)
        Handler(Grid, "FavoritenToolStripMenuItem_Click", Grid.FavoritenToolStripMenuItem, EventArgs.Empty)
        ' A single favourite is stored without any comma.
        Assert.Equal("Description", Settings.GetValue("FAVORITEN", "Favoriten"))
        Grid.mnu.Close()
    End Sub

    <Fact>
    Public Sub FavouritesDialogKeepsTheCheckedNames()
        StartGrid(Part)
        Grid.CheckBoxX1.Checked = True
        ' Form2 is answered from its own modal loop: two names are checked and Button1 confirms.
        ClosingMessageBoxes(Sub() Handler(Grid, "LinkLabel1_LinkClicked", Grid.LinkLabel1, Nothing),
                            Sub(dialog As Form2)
                                Assert.Equal("Favoriten bearbeiten", dialog.Text)
                                dialog.CheckedListBox1.SetItemChecked(dialog.CheckedListBox1.Items.IndexOf("Part Number"), True)
                                dialog.CheckedListBox1.SetItemChecked(dialog.CheckedListBox1.Items.IndexOf("Cost"), True)
                                dialog.Button1.PerformClick()
                            End Sub)
        ' The stored names come out sorted, Cost before Part Number, and the filter applies at
        ' once. The part's tracking group shows only Part Number and the summary group nothing.
        Assert.Equal("Cost,Part Number", Settings.GetValue("FAVORITEN", "Favoriten"))
        Assert.Equal({"Part Number"}, Texts(Group(Tracking).Nodes))
        Assert.Empty(Texts(Group(Summary).Nodes))
    End Sub

    <Fact>
    Public Sub AddButtonAddsACustomPropertyAndRefusesAnEmptyName()
        StartGrid(Part)
        ' The first confirm with an empty name gives one warning and leaves the dialog open. The
        ' name and value are then filled in and confirmed again.
        Dim messages As List(Of String) = ClosingMessageBoxes(Sub() Grid.GlassButton1.PerformClick(),
                            Sub(dialog As Form1)
                                dialog.Button1.PerformClick()
                                Assert.True(dialog.Visible)
                                dialog.TextBox1.Text = "Supplier"
                                dialog.TextBox2.Text = "ACME"
                                dialog.Button1.PerformClick()
                            End Sub)
        Assert.Equal({"Bitte einen Namen für die Property eingeben"}, messages)
        Assert.Equal("ACME", Prop(Part, Custom, "Supplier"))
        ' The new property also appears as a row of the custom group, without a refresh.
        Assert.Equal("ACME", Row(Custom, "Supplier").Cells(1).Text)

        Assembly.Activate()
        ' With two occurrences selected, the property is added to both parts. TextBox2 is left
        ' untouched, so each gets an empty value.
        Occurrences(1, 2)
        ClosingMessageBoxes(Sub() Grid.GlassButton1.PerformClick(),
                            Sub(dialog As Form1)
                                dialog.TextBox1.Text = "Batch"
                                dialog.Button1.PerformClick()
                            End Sub)
        Assert.Equal("", Prop(Part, Custom, "Batch"))
        Assert.Equal("", Prop(Plate, Custom, "Batch"))
    End Sub

    <Fact>
    Public Sub MenuDeletesACustomProperty()
        StartGrid(Part)
        ' On a custom row the menu shows its delete item. The click removes the property from the
        ' part, so looking it up afterwards raises ArgumentException.
        MouseDown(Row(Custom, "Cost"), MouseButtons.Right)
        Assert.True(Grid.PropertyLöschenToolStripMenuItem.Visible)
        Handler(Grid, "PropertyLöschenToolStripMenuItem_Click", Grid.PropertyLöschenToolStripMenuItem, EventArgs.Empty)
        Grid.mnu.Close()
        Assert.Throws(Of ArgumentException)(Function() Prop(Part, Custom, "Cost"))
    End Sub

    <Fact>
    Public Sub RefreshReadsTheDocumentAgain()
        StartGrid(Part)
        ' The value is changed in the document directly, not through the grid; LinkLabel2's
        ' handler must read it in again.
        Part.PropertySets.Item(Tracking).Item("Part Number").Value = "P-101"
        Handler(Grid, "LinkLabel2_LinkClicked", Grid.LinkLabel2, Nothing)
        Assert.Equal("P-101", Row(Tracking, "Part Number").Cells(1).Text)
    End Sub

    ''' <summary>
    ''' A click on the Material value shows the material combo in that cell.
    ''' </summary>
    Private Sub ClickMaterial()
        ' The cell-selected handler is invoked directly, with event args built for that value
        ' cell.
        Handler(Grid, "PropertyTree_CellSelected", Grid.PropertyTree, New AdvTreeCellEventArgs(Row(Tracking, "Material").Cells(1)))
    End Sub

    <Fact>
    Public Sub MaterialComboSetsThePartsMaterial()
        StartGrid(Part)
        ClickMaterial()
        Dim cell As Cell = Row(Tracking, "Material").Cells(1)
        ' The combo is hosted in the clicked cell and lists the material names in alphabetical
        ' order.
        Assert.Same(Grid.cbMat, cell.HostedControl)
        Assert.Equal({"ABS Plastic", "Aluminum 6061", "Copper", "Default", "Steel"}, Grid.cbMat.Items.Cast(Of String))
        ' Choosing an item sets the part's active material and writes the Material property. It
        ' also puts the name into the cell as text and removes the combo from the cell.
        Grid.cbMat.SelectedItem = "Copper"
        Assert.Equal("Copper", Part.ActiveMaterial.DisplayName)
        Assert.Equal("Copper", Prop(Part, Tracking, "Material"))
        Assert.Equal("Copper", cell.Text)
        Assert.Null(cell.HostedControl)

        Assembly.Activate()
        ' For two selected occurrences, one choice is written to both parts.
        Occurrences(1, 2)
        ClickMaterial()
        Grid.cbMat.SelectedItem = "ABS Plastic"
        Assert.Equal("ABS Plastic", Prop(Part, Tracking, "Material"))
        Assert.Equal("ABS Plastic", Prop(Plate, Tracking, "Material"))
    End Sub

    <Fact>
    Public Sub GroupClickTogglesAndStoresTheExpandState()
        StartGrid(Part)
        ' Each left click on a group header toggles it. It adds or removes the group's name in the
        ' comma-separated OPTIONS/Expand setting.
        MouseDown(Group(Tracking), MouseButtons.Left)
        Assert.True(Group(Tracking).Expanded)
        Assert.Contains(Tracking, Settings.GetValue("OPTIONS", "Expand").Split(","c))
        MouseDown(Group(Tracking), MouseButtons.Left)
        Assert.False(Group(Tracking).Expanded)
        Assert.DoesNotContain(Tracking, Settings.GetValue("OPTIONS", "Expand").Split(","c))
    End Sub

    <Fact>
    Public Sub F12CopiesTheNetworkAddress()
        StartGrid(Part)
        ' The expected address comes from TDes first. F12 must put that same text on the clipboard
        ' and into the single message box it shows.
        Dim mac As String = TDes.GetMacAdress(False)
        Dim messages As List(Of String) = ClosingMessageBoxes(Sub() Handler(Grid, "MainForm_KeyDown", Grid, New KeyEventArgs(Keys.F12)))
        Assert.Equal(mac, Clipboard.GetText)
        Assert.Contains(mac, messages.Single)
    End Sub
End Class
