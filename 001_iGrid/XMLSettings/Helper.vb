''' <summary>
''' Small shared helpers of the add-in: error log, write protection, file path parts.
''' </summary>
Public Class Helper
    ''' <summary>
    ''' Appends a dated line to XMLSettings.log in the temp folder.
    ''' </summary>
    Public Shared Sub ErrLog(ByVal text As String)
        IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetTempPath(), "XMLSettings.log"), Now.ToString("s") & " " & text & vbNewLine)
    End Sub

    Public Shared Function IssWriteProtection(ByVal fileName As String) As Boolean
        Return New IO.FileInfo(fileName).IsReadOnly
    End Function

    ''' <summary>
    ''' The folder of FullName when Path is True, else its file name; "\" and "/" both separate.
    ''' </summary>
    Public Shared Function GetPathfromString(ByVal FullName As String, ByVal Path As Boolean) As String
        Dim asSplit() As String = Split(FullName.Replace("/", "\"), "\")
        If Not Path Then Return asSplit(UBound(asSplit))
        ReDim Preserve asSplit(UBound(asSplit) - 1)
        Return Join(asSplit, "\")
    End Function
End Class
