' Stand-in for Autodesk Inventor 2016's object model (Inventor can't be had here): enums, small
' helper objects (NameValueMap, ObjectCollection, ObjectsEnumerator, ...), SoftwareVersion and the
' material library. Enum names and values are Inventor's.

Public Enum DocumentTypeEnum
    kPartDocumentObject = 12290
    kAssemblyDocumentObject = 12291
    kDrawingDocumentObject = 12292
End Enum

Public Enum EventTimingEnum
    kBefore = 4097
    kAfter = 4098
    kAbort = 4099
End Enum

Public Enum HandlingCodeEnum
    kEventHandled = 513
    kEventNotHandled = 514
    kEventCanceled = 515
End Enum

Public Enum CommandTypesEnum
    kShapeEditCmdType = 1
    kQueryOnlyCmdType = 2
    kFileOperationsCmdType = 4
    kFilePropertyEditCmdType = 8
    kUpdateWithReferencesCmdType = 16
    kNonShapeEditCmdType = 32
    kEditMaskCmdType = 57
    kReferencesChangeCmdType = 64
    kSchemaChangeCmdType = 128
End Enum

Public Enum ButtonDisplayEnum
    kNoTextWithIcon = 43009
    kAlwaysDisplayText = 43010
    kDisplayTextInLearningMode = 43011
End Enum

Public Enum DockingStateEnum
    kDockBottom = 1
    kDockLeft = 2
    kDockRight = 4
    kDockTop = 8
    kFloat = 16
End Enum

Public Enum SelectionDeviceEnum
    kGraphicsWindowSelection = 15361
    kBrowserSelection = 15362
    kNameSelection = 15363
    kUnknownSelection = 15364
End Enum

Public Class NameValueMap
End Class

Public Class Point
End Class

Public Class Point2d
End Class

Public Class View
End Class

Public Class BrowserPane
End Class

Public Class BrowserPanesEvents
    Public Event OnBrowserNodeActivate(BrowserNodeDefinition As Object, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
End Class

''' <summary>A collection the caller fills (Inventor makes it with TransientObjects.CreateObjectCollection).</summary>
Public Class ObjectCollection
    Inherits ItemList(Of Object)

    Public Sub Add(Item As Object)
        Items.Add(Item)
    End Sub

    Default Public ReadOnly Property Item(Index As Integer) As Object
        Get
            Return At(Items, Index)
        End Get
    End Property
End Class

''' <summary>A read-only list of objects handed out by Inventor (e.g. the entities of a selection event).</summary>
Public Class ObjectsEnumerator
    Inherits ItemList(Of Object)

    Friend Sub New(items As IEnumerable(Of Object))
        Me.Items.AddRange(items)
    End Sub

    Default Public ReadOnly Property Item(Index As Integer) As Object
        Get
            Return At(Items, Index)
        End Get
    End Property
End Class

Public Class SoftwareVersion
    ''' <summary>"2016": this stands in for Inventor 2016. Settable (in Inventor it is read-only) so a
    ''' test can pose as another version.</summary>
    Public Property DisplayVersion As String = "2016"
End Class

Public Class MaterialAsset
    Friend Sub New(displayName As String)
        Me.DisplayName = displayName
    End Sub

    Public ReadOnly Property DisplayName As String
End Class

Public Class AssetLibrary
    Friend Sub New(ParamArray materials As String())
        For Each m In materials
            MaterialAssets.Items.Add(New MaterialAsset(m))
        Next
    End Sub

    Public ReadOnly Property MaterialAssets As New AssetsEnumerator
End Class

Public Class AssetsEnumerator
    Inherits ItemList(Of MaterialAsset)

    ''' <summary>By 1-based index or by DisplayName; throws when there is no such asset.</summary>
    Default Public ReadOnly Property Item(Index As Object) As MaterialAsset
        Get
            Return Find(Items, Index, Function(a, s) a.DisplayName = s, "Asset")
        End Get
    End Property
End Class

''' <summary>What the collections share: their items, Count and For Each.</summary>
Public MustInherit Class ItemList(Of T)
    Implements IEnumerable
    Friend ReadOnly Items As New List(Of T)

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Items.GetEnumerator()
    End Function
End Class

''' <summary>Helpers for the collections: Inventor's are 1-based and throw on a missing item.</summary>
Friend Module Lists
    Friend Function At(Of T)(items As List(Of T), index As Integer) As T
        If index < 1 OrElse index > items.Count Then Throw New ArgumentException("Index out of range: " & index)
        Return items(index - 1)
    End Function

    ''' <summary>A string index is looked up with matches; anything else is a 1-based index.</summary>
    Friend Function Find(Of T As Class)(items As List(Of T), index As Object, matches As Func(Of T, String, Boolean), what As String) As T
        If TypeOf index Is String Then
            Dim found = items.Find(Function(x) matches(x, CStr(index)))
            If found Is Nothing Then Throw New ArgumentException(what & " """ & CStr(index) & """ does not exist.")
            Return found
        End If
        Return At(items, CInt(index))
    End Function

    ''' <summary>Adds item before or after the one whose name is target; at the end when target is
    ''' empty or not there.</summary>
    Friend Sub Insert(Of T)(items As List(Of T), item As T, name As Func(Of T, String), target As String, before As Boolean)
        Dim i = If(String.IsNullOrEmpty(target), -1, items.FindIndex(Function(x) name(x) = target))
        If i < 0 Then items.Add(item) Else items.Insert(If(before, i, i + 1), item)
    End Sub

    Friend Sub Unique(Of T)(items As List(Of T), name As Func(Of T, String), internalName As String, what As String)
        If items.Exists(Function(x) name(x) = internalName) Then Throw New ArgumentException(what & " """ & internalName & """ already exists.")
    End Sub
End Module
