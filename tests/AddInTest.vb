Imports System.IO
Imports iGrid
Imports DevComponents.AdvTree

''' <summary>
''' The add-in loaded into the Inventor stand-in, as the host program does it: documents opened
''' from temp files, the add-in server activated with the application, the shipped Config.xml
''' where the installer puts it (Mono maps "C:\ProgramData" below the working folder).
''' </summary>
Public MustInherit Class AddInTest
    Implements IDisposable

    Protected Const SettingsFile As String = "C:\ProgramData\NORVIBEX\iGrid2016\Config.xml"
    Protected ReadOnly App As New Inventor.Application
    Protected ReadOnly Server As New iGrid.iGrid.StandardAddInServer
    Protected ReadOnly Settings As New XMLSettings.XMLSettings(SettingsFile)
    Protected ReadOnly Part, Plate, Bolt As Inventor.PartDocument
    Protected ReadOnly Assembly As Inventor.AssemblyDocument
    Protected ReadOnly Drawing As Inventor.DrawingDocument

    Protected Sub New()
        ' Each test gets a new folder with a random name. Open writes its files by bare name, so
        ' the test's documents land in that folder and cannot meet another test's files.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)).FullName
        Directory.CreateDirectory(Path.Combine("C:", "ProgramData", "NORVIBEX", "iGrid2016"))
        ' File.Copy without overwrite throws when the target exists. It succeeds here only because
        ' the mapped folder sits below the working folder made just before.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Config.xml"), SettingsFile)
        Part = Open("part.ipt", "[Inventor Summary Information]", "Title=Bracket", "[Design Tracking Properties]", "Part Number=P-100", "Description=Bracket 40", "Material=Steel", "[Inventor User Defined Properties]", "Cost=12")
        Plate = Open("plate.ipt", "[Inventor Summary Information]", "Title=Plate", "[Design Tracking Properties]", "Part Number=P-200", "Material=Steel", "[Inventor User Defined Properties]", "Cost=12")
        Bolt = Open("bolt.ipt", "[Inventor Summary Information]", "Title=Bolt", "[Content Library Component Properties]", "Family=ISO 4017")
        ' The occurrence lines name part.ipt, plate.ipt and bolt.ipt, which were written just
        ' above. Their order fixes the occurrence indexes that Occurrences(...) uses.
        Assembly = Open("assembly.iam", "[Inventor Summary Information]", "Title=Frame", "[Occurrences]", "part:1=part.ipt", "plate:1=plate.ipt", "bolt:1=bolt.ipt")
        Drawing = Open("drawing.idw", "[Inventor Summary Information]", "Title=Frame drawing")
    End Sub

    Private Function Open(ByVal name As String, ByVal ParamArray lines() As String) As Inventor.Document
        File.WriteAllLines(name, lines)
        Return App.Documents.Open(name)
    End Function

    Protected Sub Activate()
        ' FirstTime is True here, as in the host program.
        Server.Activate(New Inventor.ApplicationAddInSite(App), True)
    End Sub

    ''' <summary>
    ''' Loads the add-in with the document active, then does what the button does once the licence
    ''' check has passed.
    ''' </summary>
    Protected Sub StartGrid(ByVal active As Inventor.Document)
        Activate()
        ' The document is activated only after the server has been activated, so the add-in is
        ' already loaded when the document becomes active.
        active.Activate()
        IsStarted = True
        CreateWindow(True)
    End Sub

    Protected ReadOnly Property Grid As MainForm
        Get
            Return Gwin
        End Get
    End Property

    Protected Function Group(ByVal name As String) As Node
        ' Single throws unless exactly one node matches the name, so a missing or repeated group
        ' or row fails the test at once.
        Return Grid.PropertyTree.Nodes.Find(name, False).Single
    End Function

    Protected Function Row(ByVal groupName As String, ByVal name As String) As Node
        Return Group(groupName).Nodes.Find(name, False).Single
    End Function

    Protected Function Texts(ByVal nodes As NodeCollection) As String()
        Return nodes.Cast(Of Node).Select(Function(n) n.Text).ToArray
    End Function

    Protected Function Prop(ByVal doc As Inventor.Document, ByVal setName As String, ByVal name As String) As Object
        Return doc.PropertySets.Item(setName).Item(name).Value
    End Function

    ''' <summary>
    ''' The indexes go to Occurrences.Item, which counts from 1 as Inventor collections do. For
    ''' example, Occurrences(1, 3) selects part:1 and bolt:1.
    ''' </summary>
    Protected Sub Occurrences(ByVal ParamArray indexes() As Integer)
        Dim selection As New Inventor.ObjectCollection
        For Each i As Integer In indexes
            selection.Add(Assembly.ComponentDefinition.Occurrences.Item(i))
        Next
        ' Clearing the set first makes it hold exactly the given occurrences. A call with no
        ' indexes therefore leaves nothing selected.
        Assembly.SelectSet.Clear()
        Assembly.SelectSet.SelectMultiple(selection)
    End Sub

    Protected Sub Edit(ByVal cell As Cell, ByVal text As String)
        ' Edit passes the grid, the handler name, the tree as sender and newly built event args,
        ' instead of typing into the tree control.
        Handler(Grid, "PropertyTree_CellEditEnding", Grid.PropertyTree, New CellEditEventArgs(cell, text))
    End Sub

    Protected Sub MouseDown(ByVal node As Node, ByVal button As MouseButtons)
        Handler(Grid, "PropertyTree_NodeMouseDown", Grid.PropertyTree, New TreeNodeMouseEventArgs(node, button))
    End Sub

    ''' <summary>
    ''' The module's state lives as long as the add-in; a test's add-in goes with its test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Grid reads Gwin, so it has to be disposed before Gwin is set to Nothing. Otherwise the
        ' window would be left undisposed.
        Grid?.Dispose()
        oWindow?.Dispose()
        ' Clearing these module fields means the next test's add-in starts with none of this
        ' test's windows, selection or started flag.
        Gwin = Nothing
        oWindow = Nothing
        oUserInterfaceMgr = Nothing
        IsStarted = False
        SelDoc = Nothing
        MaterialCell = Nothing
    End Sub
End Class
