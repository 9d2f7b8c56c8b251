Imports System.Xml.Linq
''' <summary>
''' Settings kept in one XML file: a root element with one element per section and one child
''' element per key. Every SetValue saves the file at once; a missing file is made.
''' </summary>
Public Class XMLSettings
    Private ReadOnly m_FileName As String

    Public Sub New(ByVal fileName As String)
        m_FileName = fileName
    End Sub

    ''' <summary>
    ''' The value of section/key, Nothing when the file, the section or the key is missing.
    ''' </summary>
    Public Function GetValue(ByVal section As String, ByVal key As String) As String
        Return Load()?.Root.Element(section)?.Element(key)?.Value
    End Function

    Public Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim doc As XDocument = If(Load(), New XDocument(New XElement("Settings")))
        Dim sectionElement As XElement = doc.Root.Element(section)
        If sectionElement Is Nothing Then
            sectionElement = New XElement(section)
            doc.Root.Add(sectionElement)
        End If
        sectionElement.SetElementValue(key, value)
        Using stream As New IO.FileStream(m_FileName, IO.FileMode.Create)
            doc.Save(stream)
        End Using
    End Sub

    ''' <summary>
    ''' The file, Nothing when it is missing. It is opened rather than looked up, so that Mono's
    ''' MONO_IOMAP maps a path such as "C:\ProgramData\..." the same way for reading and writing.
    ''' </summary>
    Private Function Load() As XDocument
        Try
            Using stream As New IO.FileStream(m_FileName, IO.FileMode.Open, IO.FileAccess.Read)
                Return XDocument.Load(stream)
            End Using
        Catch ex As IO.IOException
            Return Nothing
        End Try
    End Function
End Class
