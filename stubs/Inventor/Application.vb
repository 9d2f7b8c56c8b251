' Stand-in for Autodesk Inventor 2016's object model (Inventor can't be had here): the add-in
' interface, Application, its events and the command manager (button definitions, selection events).

Public Interface ApplicationAddInServer
    Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean)
    Sub Deactivate()
    Sub ExecuteCommand(CommandID As Integer)
    ReadOnly Property Automation As Object
End Interface

Public Class ApplicationAddInSite
    ''' <summary>For the host: the site handed to an add-in's Activate.</summary>
    Public Sub New(app As Application)
        Application = app
    End Sub

    Public ReadOnly Property Application As Application
End Class

Public Class Application
    Friend m_ActiveDocument As Document

    Public Sub New()
        Documents = New Documents(Me)
    End Sub

    Public ReadOnly Property Documents As Documents

    ''' <summary>Set by Document.Activate; Nothing until a document is activated.</summary>
    Public ReadOnly Property ActiveDocument As Document
        Get
            Return m_ActiveDocument
        End Get
    End Property

    Public ReadOnly Property SoftwareVersion As New SoftwareVersion
    ''' <summary>
    ''' The active material library here is a fixed list of five named assets, unlike Inventor,
    ''' where it holds the assets of whichever library is active.
    ''' </summary>
    Public ReadOnly Property ActiveMaterialLibrary As New AssetLibrary("Default", "Steel", "Aluminum 6061", "Copper", "ABS Plastic")
    Public ReadOnly Property UserInterfaceManager As New UserInterfaceManager
    Public ReadOnly Property ApplicationEvents As New ApplicationEvents
    Public ReadOnly Property CommandManager As New CommandManager
End Class

Public Class ApplicationEvents
    Public Event OnActivateDocument(DocumentObject As Document, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

    Friend Sub FireOnActivateDocument(doc As Document, timing As EventTimingEnum)
        Dim code = HandlingCodeEnum.kEventNotHandled
        RaiseEvent OnActivateDocument(doc, timing, New NameValueMap, code)
    End Sub
End Class

Public Class CommandManager
    Public ReadOnly Property ControlDefinitions As New ControlDefinitions
    Public ReadOnly Property UserInputEvents As New UserInputEvents
End Class

Public Class ControlDefinitions
    Private ReadOnly Items As New List(Of ControlDefinition)

    ''' <summary>Throws when a definition with this InternalName already exists.</summary>
    Public Function AddButtonDefinition(DisplayName As String, InternalName As String, Classification As CommandTypesEnum,
                                        Optional ClientId As Object = Nothing, Optional DescriptionText As String = "",
                                        Optional ToolTipText As String = "", Optional StandardIcon As Object = Nothing,
                                        Optional LargeIcon As Object = Nothing,
                                        Optional ButtonDisplay As ButtonDisplayEnum = ButtonDisplayEnum.kDisplayTextInLearningMode) As ButtonDefinition
        Unique(Items, Function(d) d.InternalName, InternalName, "Control definition")
        ' Only the two names are kept here; the classification, client id, description, tooltip,
        ' icons and display mode are ignored, unlike Inventor, which stores them on the
        ' definition.
        Dim b As New ButtonDefinition(DisplayName, InternalName)
        Items.Add(b)
        Return b
    End Function
End Class

Public MustInherit Class ControlDefinition
    Friend Sub New(displayName As String, internalName As String)
        Me.DisplayName = displayName
        Me.InternalName = internalName
    End Sub

    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property InternalName As String

    ''' <summary>What a click on one of its controls does.</summary>
    Public MustOverride Sub Execute()
End Class

Public Class ButtonDefinition
    Inherits ControlDefinition

    Public Event OnExecute(Context As NameValueMap)

    Friend Sub New(displayName As String, internalName As String)
        MyBase.New(displayName, internalName)
    End Sub

    ''' <summary>Raises OnExecute, as a click on the button does.</summary>
    Public Overrides Sub Execute()
        RaiseEvent OnExecute(New NameValueMap)
    End Sub
End Class

''' <summary>Raised by the documents' SelectSet (the stand-in has no graphics window).</summary>
Public Class UserInputEvents
    Public Event OnSelect(JustSelectedEntities As ObjectsEnumerator, ByRef MoreSelectedEntities As ObjectCollection, SelectionDevice As SelectionDeviceEnum, ModelPosition As Point, ViewPosition As Point2d, View As View)
    Public Event OnUnSelect(UnSelectedEntities As ObjectsEnumerator, SelectionDevice As SelectionDeviceEnum, ModelPosition As Point, ViewPosition As Point2d, View As View)

    ''' <summary>Returns what the handlers put into MoreSelectedEntities.</summary>
    Friend Function FireOnSelect(entities As List(Of Object)) As ObjectCollection
        Dim more As New ObjectCollection
        RaiseEvent OnSelect(New ObjectsEnumerator(entities), more, SelectionDeviceEnum.kBrowserSelection, Nothing, Nothing, Nothing)
        Return more
    End Function

    Friend Sub FireOnUnSelect(entities As List(Of Object))
        RaiseEvent OnUnSelect(New ObjectsEnumerator(entities), SelectionDeviceEnum.kBrowserSelection, Nothing, Nothing, Nothing)
    End Sub
End Class
