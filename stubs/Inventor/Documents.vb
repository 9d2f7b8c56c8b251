' Stand-in for Autodesk Inventor 2016's object model (Inventor can't be had here): documents, their
' property sets, component definitions, occurrences and select sets.
'
' Documents are read from plain text files (.ipt part, .iam assembly, .idw drawing; the type comes
' from the extension): a section per property set headed by the set's Name in brackets, with
' name=value lines, and for an assembly an [Occurrences] section of
' occurrenceName=part file path relative to the assembly's folder. Nothing is saved back.

Public Class Documents
    Inherits ItemList(Of Document)
    Private ReadOnly App As Application

    Friend Sub New(app As Application)
        Me.App = app
    End Sub

    Default Public ReadOnly Property Item(Index As Integer) As Document
        Get
            Return At(Items, Index)
        End Get
    End Property

    ''' <summary>Opens a document file; for a file already open, returns that document. An assembly's
    ''' occurrence files are opened too. The document is not activated (see Document.Activate).</summary>
    Public Function Open(FullDocumentName As String, Optional OpenVisible As Boolean = True) As Document
        Dim full = Path.GetFullPath(FullDocumentName)
        Dim doc = Items.Find(Function(d) String.Equals(d.FullFileName, full, StringComparison.OrdinalIgnoreCase))
        If doc IsNot Nothing Then Return doc
        Dim lines = File.ReadAllLines(full)
        Select Case Path.GetExtension(full).ToLowerInvariant()
            Case ".ipt" : doc = New PartDocument(App, full)
            Case ".iam" : doc = New AssemblyDocument(App, full)
            Case ".idw" : doc = New DrawingDocument(App, full)
            Case Else : Throw New ArgumentException("Not a document file (.ipt, .iam, .idw): " & full)
        End Select
        Items.Add(doc)
        Try
            doc.Load(lines)
        Catch
            Items.Remove(doc)
            Throw
        End Try
        Return doc
    End Function
End Class

Public Class Document
    Friend ReadOnly App As Application

    Friend Sub New(app As Application, fullFileName As String, type As DocumentTypeEnum)
        Me.App = app
        Me.FullFileName = fullFileName
        DocumentType = type
        SelectSet = New SelectSet(app.CommandManager.UserInputEvents)
    End Sub

    Public ReadOnly Property DocumentType As DocumentTypeEnum
    Public ReadOnly Property FullFileName As String
    Public ReadOnly Property PropertySets As New PropertySets
    Public ReadOnly Property SelectSet As SelectSet

    ''' <summary>The file name, as Inventor shows it.</summary>
    Public ReadOnly Property DisplayName As String
        Get
            Return Path.GetFileName(FullFileName)
        End Get
    End Property

    ''' <summary>Raises ApplicationEvents.OnActivateDocument (kBefore), makes this the ActiveDocument,
    ''' raises it again (kAfter). Nothing happens when it is already active.</summary>
    Public Sub Activate()
        If App.m_ActiveDocument Is Me Then Return
        App.ApplicationEvents.FireOnActivateDocument(Me, EventTimingEnum.kBefore)
        App.m_ActiveDocument = Me
        App.ApplicationEvents.FireOnActivateDocument(Me, EventTimingEnum.kAfter)
    End Sub

    Friend Sub Load(lines As String())
        Dim current As PropertySet = Nothing
        Dim inOccurrences = False
        For Each raw In lines
            Dim line = raw.Trim()
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                Dim section = line.Substring(1, line.Length - 2).Trim()
                inOccurrences = section = "Occurrences"
                current = If(inOccurrences, Nothing, PropertySets.GetOrAdd(section))
                Continue For
            End If
            Dim eq = line.IndexOf("="c)
            If eq <= 0 Then Continue For
            Dim name = line.Substring(0, eq).Trim(), value = line.Substring(eq + 1).Trim()
            If inOccurrences Then
                AddOccurrence(name, Path.Combine(Path.GetDirectoryName(FullFileName), value.Replace("\"c, Path.DirectorySeparatorChar)))
            ElseIf current IsNot Nothing Then
                Dim p = current.Find(name)
                If p Is Nothing Then current.Add(value, name) Else p.Value = value
            End If
        Next
    End Sub

    Friend Overridable Sub AddOccurrence(name As String, fileName As String)
        Throw New InvalidDataException("Only an assembly has occurrences: " & FullFileName)
    End Sub
End Class

Public Class PartDocument
    Inherits Document

    Friend Sub New(app As Application, fullFileName As String)
        MyBase.New(app, fullFileName, DocumentTypeEnum.kPartDocumentObject)
        ComponentDefinition = New PartComponentDefinition(Me)
    End Sub

    Public ReadOnly Property ComponentDefinition As PartComponentDefinition

    ''' <summary>The material named by the "Material" design tracking property (the library's asset of
    ''' that name when there is one). Setting it sets that property to the asset's DisplayName.</summary>
    Public Property ActiveMaterial As MaterialAsset
        Get
            Dim p = DesignTracking.Find("Material")
            Dim name = If(p Is Nothing, "Default", CStr(p.Value))
            Return If(App.ActiveMaterialLibrary.MaterialAssets.Items.Find(Function(a) a.DisplayName = name), New MaterialAsset(name))
        End Get
        Set(value As MaterialAsset)
            If value Is Nothing Then Throw New ArgumentNullException(NameOf(value))
            Dim p = DesignTracking.Find("Material")
            If p Is Nothing Then DesignTracking.Add(value.DisplayName, "Material") Else p.Value = value.DisplayName
        End Set
    End Property

    ''' <summary>Nothing to recompute in the stand-in.</summary>
    Public Sub Update()
    End Sub

    Private ReadOnly Property DesignTracking As PropertySet
        Get
            Return PropertySets.Item("{32853F0F-3444-11D1-9E93-0060B03C1CA6}")
        End Get
    End Property
End Class

Public Class AssemblyDocument
    Inherits Document

    Friend Sub New(app As Application, fullFileName As String)
        MyBase.New(app, fullFileName, DocumentTypeEnum.kAssemblyDocumentObject)
        ComponentDefinition = New AssemblyComponentDefinition(Me)
    End Sub

    Public ReadOnly Property ComponentDefinition As AssemblyComponentDefinition

    Friend Overrides Sub AddOccurrence(name As String, fileName As String)
        Dim doc = App.Documents.Open(fileName)
        Dim definition As ComponentDefinition
        If TypeOf doc Is PartDocument Then
            definition = DirectCast(doc, PartDocument).ComponentDefinition
        ElseIf TypeOf doc Is AssemblyDocument Then
            definition = DirectCast(doc, AssemblyDocument).ComponentDefinition
        Else
            Throw New InvalidDataException("An occurrence must be a part or an assembly: " & fileName)
        End If
        ComponentDefinition.Occurrences.Items.Add(New ComponentOccurrence(name, definition, doc))
    End Sub
End Class

Public Class DrawingDocument
    Inherits Document

    Friend Sub New(app As Application, fullFileName As String)
        MyBase.New(app, fullFileName, DocumentTypeEnum.kDrawingDocumentObject)
    End Sub
End Class

Public Class ComponentDefinition
    Friend Sub New(doc As Inventor.Document)
        Document = doc
    End Sub

    ''' <summary>The document this definition belongs to.</summary>
    Public ReadOnly Property Document As Object
End Class

Public Class PartComponentDefinition
    Inherits ComponentDefinition

    Friend Sub New(doc As Inventor.Document)
        MyBase.New(doc)
    End Sub

    ''' <summary>True when the part has the "Content Library Component Properties" set.</summary>
    Public ReadOnly Property IsContentMember As Boolean
        Get
            Return DirectCast(Document, Inventor.Document).PropertySets.Items.Exists(Function(s) s.InternalName = PropertySets.ContentLibrary)
        End Get
    End Property
End Class

Public Class AssemblyComponentDefinition
    Inherits ComponentDefinition

    Friend Sub New(doc As Inventor.Document)
        MyBase.New(doc)
    End Sub

    Public ReadOnly Property Occurrences As New ComponentOccurrences
End Class

Public Class ComponentOccurrences
    Inherits ItemList(Of ComponentOccurrence)

    Default Public ReadOnly Property Item(Index As Integer) As ComponentOccurrence
        Get
            Return At(Items, Index)
        End Get
    End Property
End Class

Public Class ComponentOccurrence
    Friend Sub New(name As String, definition As ComponentDefinition, doc As Document)
        Me.Name = name
        Me.Definition = definition
        DefinitionDocumentType = doc.DocumentType
        ReferencedDocumentDescriptor = New DocumentDescriptor(doc)
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property Definition As ComponentDefinition
    Public ReadOnly Property DefinitionDocumentType As DocumentTypeEnum
    Public ReadOnly Property ReferencedDocumentDescriptor As DocumentDescriptor
End Class

Public Class DocumentDescriptor
    Friend Sub New(doc As Document)
        ReferencedDocument = doc
    End Sub

    Public ReadOnly Property ReferencedDocument As Object
End Class

''' <summary>Select and SelectMultiple add to the set and raise UserInputEvents.OnSelect once with the
''' entities just selected; Clear empties it and raises OnUnSelect with the removed ones.</summary>
Public Class SelectSet
    Inherits ItemList(Of Object)
    Private ReadOnly Events As UserInputEvents

    Friend Sub New(events As UserInputEvents)
        Me.Events = events
    End Sub

    Default Public ReadOnly Property Item(Index As Integer) As Object
        Get
            Return At(Items, Index)
        End Get
    End Property

    Public Sub Clear()
        If Items.Count = 0 Then Return
        Dim removed As New List(Of Object)(Items)
        Items.Clear()
        Events.FireOnUnSelect(removed)
    End Sub

    Public Sub [Select](Entity As Object)
        Dim c As New ObjectCollection
        c.Add(Entity)
        SelectMultiple(c)
    End Sub

    Public Sub SelectMultiple(Entities As ObjectCollection)
        Dim added As New List(Of Object)
        For Each e In Entities
            If e IsNot Nothing AndAlso Not Items.Contains(e) AndAlso Not added.Contains(e) Then added.Add(e)
        Next
        If added.Count = 0 Then Return
        Items.AddRange(added)
        Dim more = Events.FireOnSelect(added)
        If more Is Nothing Then Return
        For Each e In more
            If e IsNot Nothing AndAlso Not Items.Contains(e) Then Items.Add(e)
        Next
    End Sub
End Class

''' <summary>The four standard sets in Inventor's order, then any other set the file has.</summary>
Public Class PropertySets
    Inherits ItemList(Of PropertySet)
    Friend Const ContentLibrary = "{B9600981-DEE8-4547-8D7C-E525B3A1727A}"

    ' Name, DisplayName, InternalName; the first four are in every document.
    Private Shared ReadOnly Known As String(,) = {
        {"Inventor Summary Information", "Summary Information", "{F29F85E0-4FF9-1068-AB91-08002B27B3D9}"},
        {"Inventor Document Summary Information", "Document Summary Information", "{D5CDD502-2E9C-101B-9397-08002B2CF9AE}"},
        {"Design Tracking Properties", "Design Tracking Properties", "{32853F0F-3444-11D1-9E93-0060B03C1CA6}"},
        {"Inventor User Defined Properties", "User Defined Properties", "{D5CDD505-2E9C-101B-9397-08002B2CF9AE}"},
        {"Content Library Component Properties", "Content Library Component Properties", ContentLibrary}}

    Friend Sub New()
        For i = 0 To 3
            Items.Add(New PropertySet(Known(i, 0), Known(i, 1), Known(i, 2), i <> 3))
        Next
    End Sub

    ''' <summary>By Name, DisplayName, InternalName or 1-based index; throws when there is no such set.</summary>
    Default Public ReadOnly Property Item(Index As Object) As PropertySet
        Get
            Return Find(Items, Index, Function(p, s) p.Name = s OrElse p.DisplayName = s OrElse p.InternalName = s, "Property set")
        End Get
    End Property

    Friend Function GetOrAdd(name As String) As PropertySet
        Dim found = Items.Find(Function(p) p.Name = name OrElse p.DisplayName = name OrElse p.InternalName = name)
        If found IsNot Nothing Then Return found
        If name = Known(4, 0) Then
            found = New PropertySet(Known(4, 0), Known(4, 1), Known(4, 2), True)
        Else
            found = New PropertySet(name, name, "{" & Guid.NewGuid().ToString().ToUpperInvariant() & "}", False)
        End If
        Items.Add(found)
        Return found
    End Function
End Class

Public Class PropertySet
    Inherits ItemList(Of [Property])
    Friend ReadOnly BuiltIn As Boolean

    Friend Sub New(name As String, displayName As String, internalName As String, builtIn As Boolean)
        Me.Name = name
        Me.DisplayName = displayName
        Me.InternalName = internalName
        Me.BuiltIn = builtIn
    End Sub

    Public ReadOnly Property Name As String
    Public ReadOnly Property DisplayName As String
    Public ReadOnly Property InternalName As String

    ''' <summary>By Name, DisplayName or 1-based index; throws when there is no such property.</summary>
    Default Public ReadOnly Property Item(Index As Object) As [Property]
        Get
            Return Lists.Find(Items, Index, Function(p, s) p.Name = s OrElse p.DisplayName = s, "Property")
        End Get
    End Property

    ''' <summary>Throws when a property of this name exists.</summary>
    Public Function Add(PropValue As Object, Optional Name As Object = Nothing, Optional PropId As Object = Nothing) As [Property]
        Dim n = CStr(Name)
        If String.IsNullOrEmpty(n) Then Throw New ArgumentException("The stand-in needs a Name for a new property.")
        If Find(n) IsNot Nothing Then Throw New ArgumentException("Property """ & n & """ already exists.")
        Dim p As New [Property](Me, n, PropValue)
        Items.Add(p)
        Return p
    End Function

    Friend Function Find(name As String) As [Property]
        Return Items.Find(Function(p) p.Name = name)
    End Function
End Class

Public Class [Property]
    Private ReadOnly Parent As PropertySet

    Friend Sub New(parent As PropertySet, name As String, value As Object)
        Me.Parent = parent
        Me.Name = name
        Me.Value = value
    End Sub

    Public ReadOnly Property Name As String

    Public ReadOnly Property DisplayName As String
        Get
            Return Name
        End Get
    End Property

    Public Property Value As Object

    ''' <summary>Only a property of the user defined set or of a custom set can be deleted.</summary>
    Public Sub Delete()
        If Parent.BuiltIn Then Throw New InvalidOperationException("A property of """ & Parent.Name & """ cannot be deleted.")
        Parent.Items.Remove(Me)
    End Sub
End Class
