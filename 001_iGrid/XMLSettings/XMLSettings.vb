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
        If Not IO.File.Exists(m_FileName) Then Return Nothing
        Dim entry As XElement = XDocument.Load(m_FileName).Root.Element(section)?.Element(key)
        Return entry?.Value
    End Function

    Public Sub SetValue(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim doc As XDocument
        If IO.File.Exists(m_FileName) Then
            doc = XDocument.Load(m_FileName)
        Else
            doc = New XDocument(New XElement("Settings"))
        End If
        Dim sectionElement As XElement = doc.Root.Element(section)
        If sectionElement Is Nothing Then
            sectionElement = New XElement(section)
            doc.Root.Add(sectionElement)
        End If
        sectionElement.SetElementValue(key, value)
        doc.Save(m_FileName)
    End Sub
End Class
