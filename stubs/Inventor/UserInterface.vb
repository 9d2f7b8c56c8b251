' Stand-in for Autodesk Inventor 2016's object model (Inventor can't be had here): the user interface
' manager, its ribbons (tabs, panels, controls) and dockable windows.

Public Class UserInterfaceManager
    Public ReadOnly Property Ribbons As New Ribbons
    Public ReadOnly Property UserInterfaceEvents As New UserInterfaceEvents
    Public ReadOnly Property DockableWindows As New DockableWindows

    ''' <summary>Does what Inventor's ribbon reset does: every ribbon goes back to its built-in tabs
    ''' (whatever add-ins added goes), then OnResetRibbonInterface is raised.</summary>
    Public Sub ResetRibbonInterface()
        For Each r In Ribbons.Items
            r.Reset()
        Next
        UserInterfaceEvents.FireOnResetRibbonInterface()
    End Sub
End Class

Public Class UserInterfaceEvents
    Public Event OnResetRibbonInterface(Context As NameValueMap)

    Friend Sub FireOnResetRibbonInterface()
        RaiseEvent OnResetRibbonInterface(New NameValueMap)
    End Sub
End Class

Public Class Ribbons
    Friend ReadOnly Items As New List(Of Ribbon) From {
        New Ribbon("Part", "3D Model", "id_TabModel", "Sketch", "id_TabSketch"),
        New Ribbon("Assembly", "Assemble", "id_TabAssemble", "Design", "id_TabDesign"),
        New Ribbon("Drawing", "Place Views", "id_TabPlaceViews", "Annotate", "id_TabAnnotate")}

    ''' <summary>By InternalName ("Part", "Assembly", "Drawing") or 1-based index.</summary>
    Default Public ReadOnly Property Item(Index As Object) As Ribbon
        Get
            Return Find(Items, Index, Function(r, s) r.InternalName = s, "Ribbon")
        End Get
    End Property
End Class

Public Class Ribbon
    Private ReadOnly BuiltInTabs As String()

    ''' <param name="builtInTabs">Display name and internal name of each built-in tab, in turn.</param>
    Friend Sub New(internalName As String, ParamArray builtInTabs As String())
        Me.InternalName = internalName
        Me.BuiltInTabs = builtInTabs
        Reset()
    End Sub

    Public ReadOnly Property InternalName As String
    Public ReadOnly Property RibbonTabs As New RibbonTabs

    Friend Sub Reset()
        RibbonTabs.Items.Clear()
        For i = 0 To BuiltInTabs.Length - 1 Step 2
            RibbonTabs.Items.Add(New RibbonTab(BuiltInTabs(i), BuiltInTabs(i + 1)))
        Next
    End Sub
End Class

Public Class RibbonTabs
    Inherits ItemList(Of RibbonTab)

    ''' <summary>By InternalName or 1-based index; throws when there is no such tab.</summary>
    Default Public ReadOnly Property Item(Index As Object) As RibbonTab
        Get
            Return Find(Items, Index, Function(t, s) t.InternalName = s, "Ribbon tab")
        End Get
    End Property

    ''' <summary>Throws when a tab with this InternalName exists.</summary>
    Public Function Add(DisplayName As String, InternalName As String, ClientId As String,
                        Optional TargetTabInternalName As String = "", Optional InsertBeforeTargetTab As Boolean = False,
                        Optional Contextual As Boolean = False) As RibbonTab
        Unique(Items, Function(t) t.InternalName, InternalName, "Ribbon tab")
        Dim tab As New RibbonTab(DisplayName, InternalName)
        Insert(Items, tab, Function(t) t.InternalName, TargetTabInternalName, InsertBeforeTargetTab)
        Return tab
    End Function
End Class

Public Class RibbonTab
    Friend Sub New(displayName As String, internalName As String)
        Me.DisplayName = displayName
        Me.InternalName = internalName
    End Sub

    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property RibbonPanels As New RibbonPanels
End Class

Public Class RibbonPanels
    Inherits ItemList(Of RibbonPanel)

    ''' <summary>Throws when a panel with this InternalName exists in the tab.</summary>
    Public Function Add(DisplayName As String, InternalName As String, ClientId As String,
                        Optional TargetPanelInternalName As String = "", Optional InsertBeforeTargetPanel As Boolean = False) As RibbonPanel
        Unique(Items, Function(p) p.InternalName, InternalName, "Ribbon panel")
        Dim panel As New RibbonPanel(DisplayName, InternalName)
        Insert(Items, panel, Function(p) p.InternalName, TargetPanelInternalName, InsertBeforeTargetPanel)
        Return panel
    End Function
End Class

Public Class RibbonPanel
    Friend Sub New(displayName As String, internalName As String)
        Me.DisplayName = displayName
        Me.InternalName = internalName
    End Sub

    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property InternalName As String
    Public ReadOnly Property CommandControls As New CommandControls
End Class

Public Class CommandControls
    Inherits ItemList(Of CommandControl)

    Public Function AddButton(ButtonDefinition As ButtonDefinition, Optional UseLargeIcon As Boolean = False, Optional ShowText As Boolean = True,
                              Optional TargetControlInternalName As String = "", Optional InsertBeforeTargetControl As Boolean = False) As CommandControl
        If ButtonDefinition Is Nothing Then Throw New ArgumentNullException(NameOf(ButtonDefinition))
        Return Add(New CommandControl(ButtonDefinition), TargetControlInternalName, InsertBeforeTargetControl)
    End Function

    Public Function AddSeparator(Optional TargetControlInternalName As String = "", Optional InsertBeforeTargetControl As Boolean = False) As CommandControl
        Return Add(New CommandControl(Nothing), TargetControlInternalName, InsertBeforeTargetControl)
    End Function

    Private Function Add(control As CommandControl, target As String, before As Boolean) As CommandControl
        Insert(Items, control, Function(c) c.InternalName, target, before)
        Return control
    End Function
End Class

''' <summary>A button, or a separator: a separator has no ControlDefinition.</summary>
Public Class CommandControl
    Friend Sub New(definition As ControlDefinition)
        ControlDefinition = definition
    End Sub

    Public ReadOnly Property ControlDefinition As ControlDefinition

    Public ReadOnly Property InternalName As String
        Get
            Return If(ControlDefinition Is Nothing, "", ControlDefinition.InternalName)
        End Get
    End Property
End Class

Public Class DockableWindows
    Private ReadOnly Items As New List(Of DockableWindow)

    Public ReadOnly Property Events As New DockableWindowsEvents

    ''' <summary>The stand-in's own: the host's main window. A dockable window, when shown, stands at
    ''' its right edge with its height.</summary>
    Public Property HostWindow As Form

    ''' <summary>The window is created hidden; throws when one with this InternalName exists.</summary>
    Public Function Add(ClientId As String, InternalName As String, Title As String) As DockableWindow
        Unique(Items, Function(x) x.Name, InternalName, "Dockable window")
        Dim w As New DockableWindow(Me, InternalName, Title)
        Items.Add(w)
        Return w
    End Function
End Class

Public Class DockableWindowsEvents
    Public Event OnHide(DockableWindow As DockableWindow, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Friend Sub FireOnHide(window As DockableWindow)
        Dim code = HandlingCodeEnum.kEventNotHandled
        RaiseEvent OnHide(window, EventTimingEnum.kAfter, New NameValueMap, code)
    End Sub
End Class

''' <summary>A plain window titled Title. Closing it hides it (it is not disposed) and raises
''' DockableWindowsEvents.OnHide.</summary>
Public Class DockableWindow
    Inherits Form
    Private ReadOnly m_Windows As DockableWindows

    Friend Sub New(windows As DockableWindows, internalName As String, title As String)
        m_Windows = windows
        Name = internalName
        Text = title
        StartPosition = FormStartPosition.Manual
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        ShowInTaskbar = False
        ClientSize = New System.Drawing.Size(300, 500)
    End Sub

    ''' <summary>Stored only: the stand-in does not dock.</summary>
    Public Property DisabledDockingStates As DockingStateEnum

    ''' <summary>Stored only: a shown window always stands beside the host window.</summary>
    Public Property DockingState As DockingStateEnum = DockingStateEnum.kFloat

    ''' <summary>Puts the window with this handle (a Form or control of this process) inside, filling it.</summary>
    Public Sub AddChild(HWND As Integer)
        Dim child = Control.FromHandle(New IntPtr(HWND))
        If child Is Nothing Then Throw New ArgumentException("No window of this process has the handle " & HWND)
        If Controls.Count > 0 Then Throw New InvalidOperationException("The dockable window already has a child.")
        Dim f = TryCast(child, Form)
        If f IsNot Nothing Then
            f.TopLevel = False
            f.FormBorderStyle = FormBorderStyle.None
        End If
        child.Dock = DockStyle.Fill
        Controls.Add(child)
        child.Show()
    End Sub

    Public Sub SetMinimumSize(Height As Integer, Width As Integer)
        MinimumSize = New System.Drawing.Size(Width, Height)
    End Sub

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        Dim host = m_Windows.HostWindow
        If value AndAlso host IsNot Nothing Then SetBounds(host.Right, host.Top, Math.Max(Width, MinimumSize.Width), host.Height)
        MyBase.SetVisibleCore(value)
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        If e.Cancel OrElse e.CloseReason <> CloseReason.UserClosing Then Return
        e.Cancel = True
        Hide()
        m_Windows.Events.FireOnHide(Me)
    End Sub
End Class
