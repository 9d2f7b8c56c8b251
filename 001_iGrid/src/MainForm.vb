' Shows the property sets of the selected Inventor document, or of several selected part
' occurrences, as a tree of name and value rows, and writes edits back. ReadProps builds one group
' node per property set and one child per property, keeping the full child list in each group's
' Tag; search, the favourites filter and aktualisieren then rebuild the visible children from that
' list. Expanded groups and favourite names live in ExpArray and FavArray and are saved as
' comma-joined strings through MySetting. blLassEvent is raised around programmatic Expand and
' Collapse calls so the expand handlers don't record them. Cell edits, material choice and
' deletion act on SelDoc when it is set, otherwise on the occurrences in MultiSelDocs.
Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree
Imports XMLSettings
Public Class MainForm

    Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Casts the document to the part, drawing or assembly interface that matches its DocumentType
    ''' and returns that object's PropertySets. Any other document type gives Nothing, and so does
    ''' any exception, which is logged. ReadProps exits at once on Nothing, so callers pass the
    ''' result straight through.
    ''' </summary>
    Function GetPropSet(ByVal oInvDoc As Inventor.Document) As Inventor.PropertySets
        Try
            Dim oPropSets As Inventor.PropertySets

            If oInvDoc.DocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject Then
                Dim oPartDoc As Inventor.PartDocument = oInvDoc
                oPropSets = oPartDoc.PropertySets

            ElseIf oInvDoc.DocumentType = Inventor.DocumentTypeEnum.kDrawingDocumentObject Then
                Dim oDrawingDoc As Inventor.DrawingDocument = oInvDoc
                oPropSets = oDrawingDoc.PropertySets

            ElseIf oInvDoc.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject Then
                Dim oAssemblyDoc As Inventor.AssemblyDocument = oInvDoc
                oPropSets = oAssemblyDoc.PropertySets
            Else
                Return Nothing
            End If

            Return oPropSets

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Fills PropertyTree from a PropertySets collection in one of two modes. With Multiselect
    ''' False it clears the tree and rebuilds it. With Multiselect True it merges into the nodes
    ''' already present, so a normal build must have created the group nodes first. A Nothing
    ''' argument returns without touching the tree.
    ''' </summary>
    Sub ReadProps(ByVal propSets As Inventor.PropertySets)
        Try
            If propSets Is Nothing Then Exit Sub

            PropertyTree.BeginUpdate()

            ' Merge mode is called once per selected part, so each property either adds a missing
            ' child under its group or is compared with the value already shown.
            If Multiselect Then
                For Each propertySetiter As Inventor.PropertySet In propSets
                    Dim rootNode As Node = Nothing
                    Try
                        ' The group is looked up by the property set's DisplayName, which the
                        ' normal build stores in Root.Name. When Find has no match, indexing the
                        ' empty result throws and rootNode stays Nothing, so that set is skipped.
                        rootNode = PropertyTree.Nodes.Find(propertySetiter.DisplayName, True)(0)
                    Catch ex As Exception

                    End Try
                    If rootNode IsNot Nothing Then
                        For Each propertyiter As Inventor.Property In propertySetiter
                            Try
                                ' With the favourites box checked, only properties whose display
                                ' name is in FavArray are merged.
                                If CheckBoxX1.Checked AndAlso Not FavArray.Contains(propertyiter.DisplayName) Then Continue For

                                ' PropNode starts as a fresh node so that the catch below can fill it
                                ' in when Find has no match for this property.
                                Dim PropNode As New Node
                                Try
                                    PropNode = rootNode.Nodes.Find(propertyiter.DisplayName, True)(0)

                                Catch ex As Exception
                                    ' Reached when no child matches: the new node gets the same
                                    ' layout as in a normal build, with the name in the node text,
                                    ' the value in an added editable cell and the property object
                                    ' in Tag.
                                    PropNode.Text = propertyiter.DisplayName
                                    PropNode.Selectable = True
                                    PropNode.Editable = False

                                    Dim MyCell As New Cell
                                    MyCell.Editable = True
                                    MyCell.Selectable = True
                                    MyCell.Text = propertyiter.Value.ToString()

                                    PropNode.DataKeyString = propertyiter.Name
                                    PropNode.Tag = propertyiter
                                    PropNode.Name = propertyiter.DisplayName
                                    PropNode.Cells.Add(MyCell)
                                    rootNode.Nodes.Add(PropNode)
                                End Try
                                Try
                                    ' Cells(1) is the value cell added next to the node's own text
                                    ' cell. A node just created above holds this part's value, so
                                    ' the compare succeeds and nothing changes. Example: part A
                                    ' shows Material Steel; part B has Aluminium, which differs,
                                    ' so the cell becomes <variiert>; part C has Steel, which
                                    ' differs from <variiert>, so the marker stays.
                                    Dim vorwert As String = PropNode.Cells(1).Text

                                    If vorwert = propertyiter.Value.ToString Then Continue For

                                    Try
                                        ' When the node has no second cell, setting Cells(1)
                                        ' throws and the catch adds a cell carrying the marker
                                        ' instead.
                                        PropNode.Cells(1).Text = "<variiert>"
                                    Catch ex As Exception
                                        Dim MyCell As New Cell
                                        MyCell.Editable = True
                                        MyCell.Selectable = True
                                        MyCell.Text = "<variiert>"
                                        PropNode.Cells.Add(MyCell)
                                    End Try
                                Catch ex As Exception

                                End Try
                            Catch ex As Exception

                            End Try

                        Next
                    End If
                Next
                ' Merge mode ends here, because the clearing and rebuilding below would discard
                ' the values merged from earlier parts.
                PropertyTree.EndUpdate()
                Exit Sub
            End If
            Try
                PropertyTree.Nodes.Clear()
            Catch ex As Exception

            End Try
            ' The normal build makes one group row per property set that can't be edited or
            ' selected. Each row is styled with the ElementStyle made in MainForm_Load and keyed
            ' by the set's InternalName, which CellEditEnding passes on to SetProperty for a
            ' multi-selection.
            For Each oPropertySet As Inventor.PropertySet In propSets
                Dim Root As New Node(oPropertySet.DisplayName)
                Root.Style = style
                Root.Name = oPropertySet.DisplayName
                Root.DataKeyString = oPropertySet.InternalName
                Root.FullRowBackground = True
                Root.Editable = False
                Root.Selectable = False

                ' Restores the saved expansion for this group. blLassEvent keeps AfterExpand and
                ' AfterCollapse from writing these programmatic changes back to ExpArray and the
                ' settings. With ExpArray Nothing the group keeps its default state.
                blLassEvent = True
                If Not ExpArray Is Nothing Then
                    If ExpArray.Contains(Root.Text) Then
                        Root.Expand()
                    Else
                        Root.Collapse()
                    End If
                End If
                blLassEvent = False
                ' Only the property set with this fixed InternalName gets a second cell hosting
                ' GlassButton1, which opens Form1 and then refreshes the view. NodeMouseDown
                ' checks the same identifier to offer deletion of that set's properties.
                If oPropertySet.InternalName = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}" Then
                    Dim MyCell As New Cell
                    MyCell.HostedControl = GlassButton1
                    MyCell.HostedControl.Visible = True
                    MyCell.HostedControl.ForeColor = Color.White
                    Root.Cells.Add(MyCell)
                End If
                Call PropertyTree.Nodes.Add(Root)
                ' ChildNodes collects every child node of the group and is stored in Root.Tag.
                ' Search, the favourites filter and refresh all rebuild the visible children from
                ' it.
                Dim ChildNodes() As Node = Nothing
                For Each oProperty As Inventor.Property In oPropertySet
                    ' Each property is added inside its own Try, so one whose Value.ToString fails
                    ' is left out while the rest of the set still loads.
                    Try
                        Dim upperbound As Integer
                        Try
                            ' While ChildNodes is Nothing, GetUpperBound throws, so the first slot is
                            ' 0. After three nodes, the upper bound is 2 and the next slot is 3.
                            upperbound = ChildNodes.GetUpperBound(0) + 1
                        Catch ex As Exception
                            upperbound = 0
                        End Try
                        Dim ChildNode As New Node(oProperty.DisplayName)
                        ChildNode.Selectable = True
                        ChildNode.Editable = False

                        Dim MyCell As New Cell
                        MyCell.Editable = True
                        MyCell.Selectable = True
                        MyCell.Text = oProperty.Value.ToString()
                        ' DataKeyString holds the internal property Name for SetProperty. Tag
                        ' holds the Inventor.Property that CellEditEnding writes to. Name holds
                        ' the display name that the merge-mode Find looks up.
                        ChildNode.DataKeyString = oProperty.Name
                        ChildNode.Tag = oProperty
                        ChildNode.Name = oProperty.DisplayName
                        ChildNode.Cells.Add(MyCell)
                        ' The array grows by one slot per property and keeps its earlier entries.
                        ReDim Preserve ChildNodes(upperbound)
                        ChildNodes(upperbound) = ChildNode
                        Root.Nodes.Add(ChildNode)
                    Catch
                    End Try
                Next
                ' A set with no loadable properties leaves Root.Tag Nothing, and search and
                ' SetFavorites skip such groups.
                If ChildNodes IsNot Nothing Then Root.Tag = ChildNodes
                ' Sort orders only the visible collection. The array in Root.Tag keeps enumeration
                ' order, and that is the order search and refresh add back.
                Root.Nodes.Sort()
            Next

            PropertyTree.EndUpdate()

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' F12 copies the string returned by TDes.GetMacAdress(False) to the clipboard and shows it in
    ''' a message. Any failure is ignored.
    ''' </summary>
    Private Sub MainForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If e.KeyCode = Keys.F12 Then
                Dim oMac As String = TDes.GetMacAdress(False)
                My.Computer.Clipboard.SetText(oMac)
                MessageBox.Show("Die NetzwerkID(MacAdresse):" & vbCrLf & oMac & vbCrLf & "befindet sich jetzt in Ihrem Zwischenspeicher")
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The group-row style must exist before ReadProps runs, since every root node takes
            ' it. The gradient shades each group row from WhiteSmoke to Silver.
            style = New ElementStyle
            style.BackColor = Color.WhiteSmoke
            style.BackColor2 = Color.Silver
            style.TextColor = Color.Black
            style.BackColorGradientAngle = 90
            PropertyTree.FullRowSelect = True
            PropertyTree.CellEdit = True
            Try
                ' Restores the favourites box from the value CheckBoxX1_CheckedChanged saves as
                ' True or False. A missing or non-Boolean value throws and the designer state
                ' stays.
                CheckBoxX1.Checked = MySetting.GetValue("FAVORITEN", "Visible")
            Catch ex As Exception

            End Try
            ReadMaterial()
            ' After ReadMaterial, a selected document is loaded into the tree through Gwin, and
            ' aktualisieren then applies the current view, either favourites or saved expansion.
            ' Without SelDoc nothing is loaded here.
            If SelDoc IsNot Nothing Then
                If Gwin IsNot Nothing Then
                    Gwin.ReadProps(Gwin.GetPropSet(SelDoc))
                End If
                aktualisieren()
            End If
        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Filters each group to the children whose text starts with the search text, ignoring case. It
    ''' matches against the full list in the group's Tag rather than the visible children, so a
    ''' narrower and then wider search still finds everything. Example: ti matches Title but not
    ''' Subtitle.
    ''' </summary>
    Private Sub tbSearch_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbSearch.TextChanged
        Try
            PropertyTree.BeginUpdate()
            If tbSearch.Text.Length > 0 Then
                Dim MyArray() As Node = Nothing
                For Each mynode As Node In PropertyTree.Nodes
                    ' Groups without a Tag array are left alone. Every other group is collapsed
                    ' first and expanded again only when it has at least one match.
                    If mynode.Tag IsNot Nothing Then
                        blLassEvent = True
                        mynode.Collapse()
                        blLassEvent = False
                        Dim Sarray() As Node = mynode.Tag
                        For Each child As Node In Sarray
                            If child.Text.ToLower.StartsWith(tbSearch.Text.ToLower()) Then
                                Dim upperbound As Integer
                                Try
                                    upperbound = MyArray.GetUpperBound(0) + 1
                                Catch ex As Exception
                                    upperbound = 0
                                End Try
                                ReDim Preserve MyArray(upperbound)
                                MyArray(upperbound) = child

                            End If
                        Next
                        ' A group with no match keeps whatever children it showed before and stays
                        ' collapsed. MyArray is reset only here, which is enough because it stays
                        ' Nothing when nothing matched.
                        If MyArray IsNot Nothing AndAlso MyArray.Length > 0 Then
                            mynode.Nodes.Clear()
                            mynode.Nodes.AddRange(MyArray)
                            blLassEvent = True
                            mynode.Expand()
                            blLassEvent = False
                            MyArray = Nothing
                        End If
                    End If
                Next
            Else

                ' When the search is cleared, the favourites view is rebuilt through
                ' aktualisieren. Otherwise each group gets back its saved expansion and its full
                ' child list.
                If CheckBoxX1.Checked Then
                    aktualisieren()
                Else
                    For Each MyRoot As Node In PropertyTree.Nodes
                        blLassEvent = True
                        If ExpArray IsNot Nothing AndAlso ExpArray.Contains(MyRoot.Text) Then
                            MyRoot.Expand()
                        Else
                            MyRoot.Collapse()
                        End If
                        blLassEvent = False
                        Dim Sarray() As Node = MyRoot.Tag
                        MyRoot.Nodes.Clear()
                        If Sarray IsNot Nothing AndAlso Sarray.Length > 0 Then MyRoot.Nodes.AddRange(Sarray)
                    Next
                End If

            End If

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try
        PropertyTree.EndUpdate()
    End Sub

    Private Sub GlassButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GlassButton1.Click
        Try
            ' Form1 is shown modally, and the view is refreshed once it closes.
            Dim win As New Form1
            win.ShowDialog()
            aktualisieren()
        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' Form2 is shown modally and receives PropertyTree.Nodes.
        Dim win As New Form2(PropertyTree.Nodes)
        win.ShowDialog()
    End Sub
    ''' <summary>
    ''' Shows only favourite properties. Each group keeps the children from its Tag array whose text
    ''' is in FavArray and is expanded, while children not in FavArray are removed from the tree.
    ''' The Tag array is untouched, so aktualisieren can restore every child later. With FavArray
    ''' Nothing the tree is left as it is.
    ''' </summary>
    Sub SetFavorites()
        Try
            Dim MyArray() As Node = Nothing
            If FavArray Is Nothing Then Exit Sub
            PropertyTree.BeginUpdate()
            For Each mynode As Node In PropertyTree.Nodes
                If mynode.Tag IsNot Nothing Then
                    blLassEvent = True
                    mynode.Collapse()
                    blLassEvent = False
                    Dim Sarray() As Node = mynode.Tag
                    For Each child As Node In Sarray
                        If FavArray.Contains(child.Text) Then
                            Dim upperbound As Integer
                            Try
                                upperbound = MyArray.GetUpperBound(0) + 1
                            Catch ex As Exception
                                upperbound = 0
                            End Try
                            ReDim Preserve MyArray(upperbound)
                            MyArray(upperbound) = child
                        Else
                            ' Remove detaches the child from its group, so a group without any
                            ' favourite ends up empty and collapsed.
                            child.Remove()
                        End If
                    Next
                    If MyArray IsNot Nothing AndAlso MyArray.Length > 0 Then
                        mynode.Nodes.Clear()
                        mynode.Nodes.AddRange(MyArray)
                        blLassEvent = True
                        mynode.Expand()
                        blLassEvent = False
                        MyArray = Nothing
                    End If
                End If
            Next
            PropertyTree.EndUpdate()
        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try


    End Sub

    ''' <summary>
    ''' Applies the current view without reloading properties. With favourites checked it calls
    ''' SetFavorites. Otherwise, with SelDoc set, every group gets its saved expansion and its full
    ''' child list back from Tag. With no SelDoc but more than one occurrence in MultiSelDocs, the
    ''' part occurrences are merged into the existing tree. A single occurrence with no SelDoc
    ''' leaves the tree unchanged.
    ''' </summary>
    Sub aktualisieren()
        Try

            If CheckBoxX1.Checked Then
                SetFavorites()
            Else
                If SelDoc IsNot Nothing Then
                    For Each mynode As Node In PropertyTree.Nodes
                        Try
                            blLassEvent = True
                            ' With ExpArray Nothing, Contains throws and the group keeps its
                            ' current state. blLassEvent is reset after the Try either way.
                            If ExpArray.Contains(mynode.Text) Then
                                mynode.Expand()
                            Else
                                mynode.Collapse()
                            End If
                        Catch ex As Exception
                        End Try
                        blLassEvent = False
                        Dim Sarray() As Node = mynode.Tag
                        mynode.Nodes.Clear()
                        If Sarray IsNot Nothing AndAlso Sarray.Length > 0 Then mynode.Nodes.AddRange(Sarray)
                    Next
                ElseIf MultiSelDocs IsNot Nothing AndAlso MultiSelDocs.Length > 1 Then
                    ' Multiselect is raised for the merge calls and lowered afterwards.
                    ' Occurrences whose definition isn't a part are skipped.
                    Multiselect = True

                    For Each item As Inventor.ComponentOccurrence In MultiSelDocs
                        If item.DefinitionDocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject Then
                            Gwin.ReadProps(Gwin.GetPropSet(item.Definition.Document))

                        End If
                    Next
                    Multiselect = False
                End If
            End If

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try

    End Sub

    Private Sub CheckBoxX1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxX1.CheckedChanged
        Try

            ' Refreshes first, then stores the box state as the text True or False, which
            ' MainForm_Load reads back.
            aktualisieren()
            If CheckBoxX1.Checked Then
                MySetting.SetValue("FAVORITEN", "Visible", "True")
            Else
                MySetting.SetValue("FAVORITEN", "Visible", "False")
            End If

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Handles collapses made by the user, when blLassEvent is False, by dropping the group from
    ''' ExpArray and saving the list.
    ''' </summary>
    Private Sub PropertyTree_AfterCollapse(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeNodeEventArgs) Handles PropertyTree.AfterCollapse
        Try
            If blLassEvent Then Exit Sub
            Try
                For y As Integer = 0 To ExpArray.GetUpperBound(0)
                    ' Removal swaps in the last entry and shrinks the array by one, so order isn't
                    ' kept: {A, B, C} minus A gives {C, B}. With ExpArray Nothing, GetUpperBound
                    ' throws and the catch keeps it Nothing.
                    If ExpArray(y) = e.Node.Text Then
                        ExpArray(y) = ExpArray(ExpArray.GetUpperBound(0))
                        ReDim Preserve ExpArray(ExpArray.GetUpperBound(0) - 1)
                        Exit For
                    End If
                Next

            Catch ex As Exception
                ExpArray = Nothing
            End Try
            Try
                ' The list is saved as one comma-joined string under OPTIONS and Expand. A failure
                ' to save is ignored.
                MySetting.SetValue("OPTIONS", "Expand", Join(ExpArray, ","))
            Catch ex As Exception

            End Try

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Records a user expansion in ExpArray once, appending it at upperbound, and saves the list.
    ''' When ExpArray is Nothing, Contains throws and the catch starts a one-element array holding
    ''' this group.
    ''' </summary>
    Private Sub PropertyTree_AfterExpand(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeNodeEventArgs) Handles PropertyTree.AfterExpand
        Try
            If blLassEvent Then Exit Sub
            Try
                Dim upperbound As Integer
                Try
                    upperbound = ExpArray.GetUpperBound(0) + 1
                Catch ex As Exception
                    upperbound = 0
                End Try
                If Not ExpArray.Contains(e.Node.Text) Then
                    ReDim Preserve ExpArray(upperbound)
                    ExpArray(upperbound) = e.Node.Text
                End If
            Catch ex As Exception
                ReDim Preserve ExpArray(0)
                ExpArray(0) = e.Node.Text

            End Try
            Try
                MySetting.SetValue("OPTIONS", "Expand", Join(ExpArray, ","))
            Catch ex As Exception

            End Try


        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try

    End Sub

    ''' <summary>
    ''' Writes an edited value back after checking that the file exists, isn't write-protected per
    ''' Helper.IssWriteProtection and isn't a Normteil per IsNormteil. Each failed check shows a
    ''' message naming the file. For SelDoc the edit goes straight to the Inventor.Property in the
    ''' node's Tag. For a multi-selection, SetProperty gets the group's InternalName and the
    ''' property's Name from the DataKeyStrings set in ReadProps, so the one new text goes to every
    ''' document that passes.
    ''' </summary>
    Private Sub PropertyTree_CellEditEnding(ByVal sender As Object, ByVal e As DevComponents.AdvTree.CellEditEventArgs) Handles PropertyTree.CellEditEnding
        Try
            Dim mycell As Cell = e.Cell
            Dim MyNode As Node = mycell.Parent
            If SelDoc IsNot Nothing Then
                If IO.File.Exists(SelDoc.FullFileName) Then
                    If Not Helper.IssWriteProtection(SelDoc.FullFileName) Then
                        If Not IsNormteil(SelDoc) Then
                            If MyNode.Tag IsNot Nothing Then
                                Dim prop As Inventor.Property = MyNode.Tag
                                prop.Value = e.NewText
                            End If

                        Else
                            MessageBox.Show(Helper.GetPathfromString(SelDoc.FullFileName, False) & " ist ein Normteil")
                        End If
                    Else
                        MessageBox.Show(Helper.GetPathfromString(SelDoc.FullFileName, False) & " ist schreibgeschützt")
                    End If
                Else
                    MessageBox.Show("Datei: " & Helper.GetPathfromString(SelDoc.FullFileName, False) & " ist nicht vorhanden")
                End If
            ElseIf MultiSelDocs IsNot Nothing Then
                For Each MyInvComp As Inventor.ComponentOccurrence In MultiSelDocs
                    Dim invDoc As Inventor.Document = MyInvComp.Definition.Document
                    If IO.File.Exists(invDoc.FullFileName) Then
                        If Not Helper.IssWriteProtection(invDoc.FullFileName) Then
                            If Not IsNormteil(MyInvComp) Then
                                SetProperty(MyInvComp.Definition.Document, MyNode.Parent.DataKeyString, MyNode.DataKeyString, e.NewText)
                            Else
                                MessageBox.Show(Helper.GetPathfromString(invDoc.FullFileName, False) & " ist ein Normteil")
                            End If
                        Else
                            MessageBox.Show(Helper.GetPathfromString(MyInvComp.Definition.Document.FullFileName, False) & " ist schreibgeschützt")
                        End If
                    Else
                        MessageBox.Show("Datei: " & Helper.GetPathfromString(invDoc.FullFileName, False) & " ist nicht vorhanden")
                    End If

                Next
            End If

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try

    End Sub
    ''' <summary>
    ''' Turns the value cell of the Material row into a combo box of MaterialArray entries. Any
    ''' other cell, including the Material name cell, removes the combo from the last cell that
    ''' hosted it. Drawings are excluded. When SelDoc is Nothing, reading its DocumentType throws
    ''' and is ignored, so a multi-selection goes on to the material check.
    ''' </summary>
    Private Sub PropertyTree_CellSelected(ByVal sender As Object, ByVal e As DevComponents.AdvTree.AdvTreeCellEventArgs) Handles PropertyTree.CellSelected
        Try
            Dim MyNode As Node = e.Cell.Parent
            If SelDoc IsNot Nothing OrElse MultiSelDocs IsNot Nothing Then
                Try
                    If SelDoc.DocumentType = Inventor.DocumentTypeEnum.kDrawingDocumentObject Then Exit Sub
                Catch ex As Exception
                End Try
                If MyNode.Text.ToLower = "material" Then
                    Try
                        Dim CellText As String = e.Cell.Text
                        ' The name cell's text is the node text Material, so only the value cell
                        ' passes this test.
                        If CellText.ToLower <> "material" Then
                            ' Matload is held True while the combo is refilled and set, so
                            ' cbMat_SelectedIndexChanged ignores these programmatic changes and no
                            ' material is applied.
                            Matload = True
                            cbMat.Items.Clear()
                            cbMat.Items.AddRange(MaterialArray)
                            cbMat.Text = CellText
                            cbMat.Sorted = True
                            ' MaterialCell remembers the host cell, so the combo can later be
                            ' removed and the cell text updated after a choice.
                            MaterialCell = e.Cell
                            MaterialCell.HostedControl = cbMat
                            MaterialCell.HostedControl.Visible = True
                            Matload = False
                        Else
                            If MaterialCell IsNot Nothing Then MaterialCell.HostedControl = Nothing
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    If MaterialCell IsNot Nothing Then MaterialCell.HostedControl = Nothing
                End If
            End If
        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)

        End Try
    End Sub

    Private Sub PropertyTree_NodeMouseDown(ByVal sender As Object, ByVal e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles PropertyTree.NodeMouseDown
        Try
            ' Any click on a group row toggles it. Since blLassEvent isn't raised here,
            ' AfterExpand and AfterCollapse record the change in ExpArray.
            If e.Node.HasChildNodes Then
                If e.Node.Expanded Then
                    e.Node.Collapse()
                Else
                    e.Node.Expand()
                End If
            Else
                ' A right click on a property row opens the context menu. In the favourites view
                ' the menu item removes the property; otherwise it adds it, and it is disabled
                ' when the name is already a favourite. The delete item appears only under the
                ' group with the fixed InternalName checked in ReadProps.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    FavoritenToolStripMenuItem.Enabled = True
                    If CheckBoxX1.Checked Then
                        FavoritenToolStripMenuItem.Text = "aus Favoriten entfernen"

                    Else
                        FavoritenToolStripMenuItem.Text = "zu Favoriten hinzufügen"
                        If FavArray IsNot Nothing AndAlso FavArray.Contains(e.Node.Text) Then
                            FavoritenToolStripMenuItem.Enabled = False
                        End If
                    End If
                    If e.Node.Parent IsNot Nothing AndAlso e.Node.Parent.DataKeyString = "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}" Then
                        PropertyLöschenToolStripMenuItem.Visible = True
                    Else
                        PropertyLöschenToolStripMenuItem.Visible = False
                    End If
                    ' mnu.Tag carries the node's display text to both menu handlers.
                    mnu.Tag = e.Node.Text
                    mnu.Show(Cursor.Position)
                End If
            End If

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)

        End Try
    End Sub
    ''' <summary>
    ''' Deletes the property named by mnu.Tag through DeleteUDP, either from SelDoc or from every
    ''' selected occurrence whose file exists, then refreshes the view. Errors here are dropped
    ''' without logging.
    ''' </summary>
    Private Sub PropertyLöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertyLöschenToolStripMenuItem.Click
        Try
            If SelDoc IsNot Nothing Then
                DeleteUDP(SelDoc, mnu.Tag.ToString)
            ElseIf MultiSelDocs IsNot Nothing Then
                For Each MyInvComp As Inventor.ComponentOccurrence In MultiSelDocs
                    Dim MyDoc As Inventor.Document = MyInvComp.Definition.Document
                    If IO.File.Exists(MyDoc.FullFileName) Then

                        DeleteUDP(MyDoc, mnu.Tag.ToString)
                    End If
                Next
            End If
            aktualisieren()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds or removes the right-clicked name in FavArray, depending on whether the favourites view
    ''' is on. It then refreshes and saves the list comma-joined under FAVORITEN and Favoriten.
    ''' </summary>
    Private Sub FavoritenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FavoritenToolStripMenuItem.Click
        Try
            Dim MyText As String = CType(mnu.Tag, String)
            If MyText IsNot Nothing AndAlso MyText.Length > 0 Then
                If CheckBoxX1.Checked Then

                    If FavArray.Contains(MyText) Then

                        For y As Integer = 0 To FavArray.GetUpperBound(0)
                            If FavArray(y) = MyText Then

                                ' Removal swaps the last entry into the match's slot and shrinks
                                ' the array by one: {Title, Author, Mass} minus Title gives {Mass,
                                ' Author}.
                                FavArray(y) = FavArray(FavArray.GetUpperBound(0))
                                ReDim Preserve FavArray(FavArray.GetUpperBound(0) - 1)
                                Exit For
                            End If
                        Next
                    End If
                Else

                    Try
                        ' A name already present isn't added twice. When FavArray is Nothing,
                        ' GetUpperBound throws, so the first favourite goes into slot 0.
                        If FavArray Is Nothing OrElse Not FavArray.Contains(MyText) Then
                            Dim upperbound As Integer
                            Try
                                upperbound = FavArray.GetUpperBound(0) + 1
                            Catch ex As Exception
                                upperbound = 0
                            End Try
                            If MyText.Length > 0 Then
                                ReDim Preserve FavArray(upperbound)
                                FavArray(upperbound) = MyText
                            End If
                        End If
                    Catch ex As Exception
                    End Try

                End If

            End If

            ' The refresh runs before saving, so the tree reflects the new list even if saving
            ' fails.
            aktualisieren()
            MySetting.SetValue("FAVORITEN", "Favoriten", Join(FavArray, ","))
        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the view. With SelDoc the tree is rebuilt from the document and the view is applied.
    ''' Otherwise only aktualisieren runs, which merges a multi-selection into the existing groups.
    ''' </summary>
    Private Sub LinkLabel2_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel2.LinkClicked
        Try
            If SelDoc IsNot Nothing Then
                Gwin.ReadProps(Gwin.GetPropSet(SelDoc))
                aktualisieren()
            Else
                aktualisieren()

            End If

        Catch ex As Exception
            Helper.ErrLog(ex.StackTrace)
        End Try
    End Sub

    Private Sub cbMat_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbMat.SelectedIndexChanged
        ' Matload, set by PropertyTree_CellSelected, suppresses the programmatic changes made
        ' while the combo is filled.
        If Matload Then Exit Sub
        If SelDoc IsNot Nothing Then
            Try
                ' SelDoc is cast to PartDocument, so a non-part throws and the error is logged.
                Dim MyDoc As Inventor.PartDocument = SelDoc
                ' The chosen name's position in MaterialArray picks the entry of
                ' MaterialAssetArray, so the two arrays must list materials in the same order.
                ' cbMat.Sorted reorders only the combo's items, and the lookup goes by value, so
                ' sorting doesn't disturb it.
                MyDoc.ActiveMaterial = MaterialAssetArray(Array.IndexOf(MaterialArray, cbMat.SelectedItem))
                MyDoc.Update()
                MaterialCell.Text = cbMat.Text
                Try
                    MaterialCell.HostedControl = Nothing
                Catch ex As Exception
                End Try
            Catch ex As Exception
                Helper.ErrLog(ex.StackTrace)
            End Try
        ElseIf MultiSelDocs IsNot Nothing Then
            ' Each part occurrence gets the material separately, and a failure is logged while the
            ' loop goes on. Occurrences that aren't parts are skipped.
            For Each MyRef As Inventor.ComponentOccurrence In MultiSelDocs
                Try
                    If MyRef.DefinitionDocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject Then
                        Dim MyDoc As Inventor.PartDocument = MyRef.Definition.Document
                        MyDoc.ActiveMaterial = MaterialAssetArray(Array.IndexOf(MaterialArray, cbMat.SelectedItem))
                        MyDoc.Update()
                    End If
                Catch ex As Exception
                    Helper.ErrLog(ex.StackTrace)
                End Try

            Next
            ' The cell shows the new name, and the combo is taken out once all parts are done.
            MaterialCell.Text = cbMat.Text
            Try
                MaterialCell.HostedControl = Nothing
            Catch ex As Exception
            End Try

        End If

    End Sub

    Private Sub PropertyTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PropertyTree.Click

    End Sub
End Class
