' Stand-in for Autodesk Inventor 2016 (Inventor can't be had here): a short host program that loads an
' add-in into the stand-in object model, opens documents and shows a plain main window.
'   mono InventorHost.exe <add-in dll> <document files...>

Module Program
    <STAThread>
    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("Usage: mono InventorHost.exe <add-in dll> <document files (.ipt, .iam, .idw)...>")
            Return 2
        End If
        Dim server As Inventor.ApplicationAddInServer
        Try
            server = CreateServer(args(0))
        Catch ex As Exception
            Console.Error.WriteLine("Cannot load the add-in " & args(0) & ": " & ex.Message)
            Return 1
        End Try
        Application.EnableVisualStyles()
        Dim app As New Inventor.Application()
        Dim window As New MainWindow(app)
        app.UserInterfaceManager.DockableWindows.HostWindow = window
        ' Real Inventor loads each add-in from its registration when it starts. This host only
        ' activates the one class found in the DLL named by the first argument, and it passes
        ' FirstTime as True on every run, where Inventor passes True only on the add-in's first
        ' load.
        If Not Safely(Sub() server.Activate(New Inventor.ApplicationAddInSite(app), True)) Then server = Nothing
        window.Attach(server)
        Dim last As Inventor.Document = Nothing
        For Each f In args.Skip(1)
            Try
                last = app.Documents.Open(f)
            Catch ex As Exception
                Console.Error.WriteLine("Cannot open " & f & ": " & ex.Message)
            End Try
        Next
        If last IsNot Nothing Then Safely(AddressOf last.Activate)
        window.RefreshAll()
        Application.Run(window)
        Return 0
    End Function

    ''' <summary>As Inventor does: the add-in's class that implements ApplicationAddInServer and
    ''' carries a ProgId attribute.</summary>
    Private Function CreateServer(dll As String) As Inventor.ApplicationAddInServer
        If Not File.Exists(dll) Then Throw New FileNotFoundException("no such file.")
        Dim types As Type()
        Try
            types = Assembly.LoadFrom(Path.GetFullPath(dll)).GetTypes()
        Catch ex As ReflectionTypeLoadException
            types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
        ' Inventor creates an add-in's server from the class id registered for that add-in. This
        ' host instead takes the first concrete type that implements ApplicationAddInServer and
        ' carries a ProgId attribute, so a DLL with several such types uses whichever GetTypes
        ' lists first.
        Dim server = types.FirstOrDefault(Function(t) GetType(Inventor.ApplicationAddInServer).IsAssignableFrom(t) AndAlso
                                              Not t.IsAbstract AndAlso t.IsDefined(GetType(ProgIdAttribute), False))
        If server Is Nothing Then Throw New InvalidOperationException("no class implements Inventor.ApplicationAddInServer with a ProgId attribute.")
        Return DirectCast(Activator.CreateInstance(server), Inventor.ApplicationAddInServer)
    End Function

    ''' <summary>Runs a call into the add-in; an exception is written to stderr, as Inventor would
    ''' carry on too. Returns False when it threw.</summary>
    Function Safely(action As Action) As Boolean
        Try
            action()
            Return True
        Catch ex As Exception
            Console.Error.WriteLine("Add-in error: " & ex.ToString())
            Return False
        End Try
    End Function
End Module

''' <summary>The main window: the ribbon of the active document's type, the open documents (choosing one
''' activates it) and, for an active assembly, its occurrences (choosing them selects them).</summary>
Public Class MainWindow
    Inherits Form
    Private ReadOnly App As Inventor.Application
    Private Server As Inventor.ApplicationAddInServer
    Private WithEvents AppEvents As Inventor.ApplicationEvents
    Private WithEvents UiEvents As Inventor.UserInterfaceEvents
    Private ReadOnly Ribbon As New TabControl With {.Dock = DockStyle.Top, .Height = 130}
    Private WithEvents DocumentList As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "DisplayName", .IntegralHeight = False}
    Private WithEvents OccurrenceList As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Name", .IntegralHeight = False,
                                                           .SelectionMode = SelectionMode.MultiExtended}
    Private ReadOnly Occurrences As New GroupBox With {.Dock = DockStyle.Fill, .Text = "Occurrences"}
    Private Updating As Boolean

    Public Sub New(app As Inventor.Application)
        Me.App = app
        Text = "Inventor 2016 (stand-in)"
        StartPosition = FormStartPosition.Manual
        SetBounds(20, 20, 860, 560)
        Dim documents As New GroupBox With {.Dock = DockStyle.Left, .Width = 280, .Text = "Documents"}
        documents.Controls.Add(DocumentList)
        Occurrences.Controls.Add(OccurrenceList)
        Controls.AddRange({Occurrences, documents, Ribbon})
    End Sub

    ''' <summary>Listens to the application after the add-in did, so a ribbon rebuilt after a reset
    ''' has what the add-in added again.</summary>
    Public Sub Attach(server As Inventor.ApplicationAddInServer)
        Me.Server = server
        AppEvents = App.ApplicationEvents
        UiEvents = App.UserInterfaceManager.UserInterfaceEvents
    End Sub

    Public Sub RefreshAll()
        Dim doc = App.ActiveDocument
        Updating = True
        DocumentList.Items.Clear()
        For Each d As Inventor.Document In App.Documents
            DocumentList.Items.Add(d)
        Next
        DocumentList.SelectedItem = doc
        OccurrenceList.Items.Clear()
        Dim assembly = TryCast(doc, Inventor.AssemblyDocument)
        Occurrences.Visible = assembly IsNot Nothing
        If assembly IsNot Nothing Then
            Occurrences.Text = "Occurrences of " & assembly.DisplayName
            For Each o As Inventor.ComponentOccurrence In assembly.ComponentDefinition.Occurrences
                OccurrenceList.Items.Add(o)
                If assembly.SelectSet.Cast(Of Object).Contains(o) Then OccurrenceList.SetSelected(OccurrenceList.Items.Count - 1, True)
            Next
        End If
        Updating = False
        BuildRibbon()
    End Sub

    Private Sub BuildRibbon()
        Dim keep = If(Ribbon.SelectedTab Is Nothing, "", CStr(Ribbon.SelectedTab.Tag))
        Ribbon.TabPages.Clear()
        Dim doc = App.ActiveDocument
        If doc Is Nothing Then Return
        Dim name = If(doc.DocumentType = Inventor.DocumentTypeEnum.kPartDocumentObject, "Part",
                      If(doc.DocumentType = Inventor.DocumentTypeEnum.kAssemblyDocumentObject, "Assembly", "Drawing"))
        For Each tab As Inventor.RibbonTab In App.UserInterfaceManager.Ribbons.Item(name).RibbonTabs
            Dim page As New TabPage(tab.DisplayName) With {.Tag = tab.InternalName}
            Dim panels As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}
            For Each panel As Inventor.RibbonPanel In tab.RibbonPanels
                Dim row As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .WrapContents = False}
                For Each c As Inventor.CommandControl In panel.CommandControls
                    Dim definition = c.ControlDefinition
                    If definition Is Nothing Then
                        row.Controls.Add(New Label With {.BorderStyle = BorderStyle.Fixed3D, .Width = 2, .Height = 44})
                    Else
                        Dim button As New Button With {.Text = definition.DisplayName, .AutoSize = True, .Height = 44}
                        AddHandler button.Click, Sub() Safely(AddressOf definition.Execute)
                        row.Controls.Add(button)
                    End If
                Next
                Dim box As New GroupBox With {.Text = panel.DisplayName, .Height = 84,
                                              .Width = Math.Max(120, row.Controls.Cast(Of Control).Sum(Function(x) x.PreferredSize.Width + 8) + 16)}
                box.Controls.Add(row)
                panels.Controls.Add(box)
            Next
            page.Controls.Add(panels)
            Ribbon.TabPages.Add(page)
            If tab.InternalName = keep Then Ribbon.SelectedTab = page
        Next
    End Sub

    Private Sub AppEvents_OnActivateDocument(DocumentObject As Inventor.Document, BeforeOrAfter As Inventor.EventTimingEnum,
                                             Context As Inventor.NameValueMap, ByRef HandlingCode As Inventor.HandlingCodeEnum) Handles AppEvents.OnActivateDocument
        If BeforeOrAfter = Inventor.EventTimingEnum.kAfter Then RefreshAll()
    End Sub

    Private Sub UiEvents_OnResetRibbonInterface(Context As Inventor.NameValueMap) Handles UiEvents.OnResetRibbonInterface
        BuildRibbon()
    End Sub

    Private Sub DocumentList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DocumentList.SelectedIndexChanged
        Dim doc = TryCast(DocumentList.SelectedItem, Inventor.Document)
        If Not Updating AndAlso doc IsNot Nothing Then Safely(AddressOf doc.Activate)
    End Sub

    Private Sub OccurrenceList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles OccurrenceList.SelectedIndexChanged
        If Updating OrElse App.ActiveDocument Is Nothing Then Return
        Dim selectSet = App.ActiveDocument.SelectSet
        Safely(Sub()
                   selectSet.Clear()
                   If OccurrenceList.SelectedItems.Count = 0 Then Return
                   Dim entities As New Inventor.ObjectCollection
                   For Each o In OccurrenceList.SelectedItems
                       entities.Add(o)
                   Next
                   selectSet.SelectMultiple(entities)
               End Sub)
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If Server IsNot Nothing Then Safely(AddressOf Server.Deactivate)
        MyBase.OnFormClosed(e)
    End Sub
End Class
