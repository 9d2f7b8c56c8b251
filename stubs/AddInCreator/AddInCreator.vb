' Stand-in for AddInCreator.exe, the add-in maker's own tool that registers the add-in with Inventor
' (it can't be had here). The installer starts it in the installed add-in folder; it writes an
' Inventor .addin manifest next to itself for each add-in assembly found there: the add-in
' server class's Guid as class id and the assembly's path.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Module AddInCreator
    Sub Main()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        AddHandler AppDomain.CurrentDomain.ReflectionOnlyAssemblyResolve, AddressOf ResolveReference
        For Each dll As String In Directory.GetFiles(folder, "*.dll")
            Dim classId As String = FindAddInServerGuid(dll)
            If classId Is Nothing Then Continue For
            Dim name As String = Path.GetFileNameWithoutExtension(dll)
            Dim manifest As New XElement("Addin", New XAttribute("Type", "Standard"),
                New XElement("ClassId", "{" & classId & "}"),
                New XElement("ClientId", "{" & classId & "}"),
                New XElement("DisplayName", name),
                New XElement("Assembly", dll),
                New XElement("LoadOnStartUp", 1),
                New XElement("SupportedSoftwareVersionEqualTo", "20.."))
            manifest.Save(Path.Combine(folder, "Autodesk." & name & ".Inventor.addin"))
            Console.WriteLine("registered " & name & " {" & classId & "}")
        Next
    End Sub

    ''' <summary>
    ''' A reference of an inspected add-in: from the add-in's folder, else from the framework.
    ''' </summary>
    Private Function ResolveReference(ByVal sender As Object, ByVal e As ResolveEventArgs) As Assembly
        Dim beside As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, New AssemblyName(e.Name).Name & ".dll")
        If File.Exists(beside) Then Return Assembly.ReflectionOnlyLoadFrom(beside)
        Return Assembly.ReflectionOnlyLoad(e.Name)
    End Function

    ''' <summary>
    ''' The Guid of the class that carries a ProgId (the add-in server), read without running the
    ''' add-in's code.
    ''' </summary>
    Private Function FindAddInServerGuid(ByVal dll As String) As String
        Dim types() As Type
        Try
            types = Assembly.ReflectionOnlyLoadFrom(dll).GetTypes
        Catch ex As ReflectionTypeLoadException
            types = ex.Types
        Catch ex As Exception
            Return Nothing
        End Try
        For Each t As Type In types.Where(Function(x) x IsNot Nothing)
            Dim attributes As IList(Of CustomAttributeData) = CustomAttributeData.GetCustomAttributes(t)
            If Not attributes.Any(Function(a) a.AttributeType.Name = NameOf(ProgIdAttribute)) Then Continue For
            Dim guid As CustomAttributeData = attributes.FirstOrDefault(Function(a) a.AttributeType.Name = NameOf(GuidAttribute))
            If guid IsNot Nothing Then Return guid.ConstructorArguments(0).Value.ToString
        Next
        Return Nothing
    End Function
End Module
