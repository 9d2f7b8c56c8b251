Imports System.Security.Cryptography
Imports System.Net.NetworkInformation
''' <summary>
''' Text encryption for the licence files (.dat, .lic): TripleDES, written as base64.
''' </summary>
Public Class TripleDES
    Private ReadOnly m_Des As New TripleDESCryptoServiceProvider

    Public Sub New()
        Using md5 As New MD5CryptoServiceProvider
            m_Des.Key = md5.ComputeHash(Text.Encoding.UTF8.GetBytes(GetType(TripleDES).FullName))
        End Using
        m_Des.Mode = CipherMode.ECB
    End Sub

    Public Function Encrypt(ByVal plainText As String) As String
        Dim data() As Byte = Text.Encoding.UTF8.GetBytes(plainText)
        Return Convert.ToBase64String(m_Des.CreateEncryptor.TransformFinalBlock(data, 0, data.Length))
    End Function

    ''' <summary>
    ''' Throws on text that Encrypt did not make (not base64, or a wrong padding).
    ''' </summary>
    Public Function Decrypt(ByVal cipherText As String) As String
        Dim data() As Byte = Convert.FromBase64String(cipherText)
        Return Text.Encoding.UTF8.GetString(m_Des.CreateDecryptor.TransformFinalBlock(data, 0, data.Length))
    End Function

    ''' <summary>
    ''' This machine's network (MAC) address as upper-case hex without separators, the form a
    ''' licence holds. allAdapters False gives the first adapter's address; True gives the
    ''' addresses of every adapter, joined with "_".
    ''' </summary>
    Public Function GetMacAdress(ByVal allAdapters As Boolean) As String
        Dim macs As New List(Of String)
        For Each adapter As NetworkInterface In NetworkInterface.GetAllNetworkInterfaces
            Dim mac As String = adapter.GetPhysicalAddress.ToString.ToUpper
            If mac.Length > 0 AndAlso mac.Trim("0"c).Length > 0 Then macs.Add(mac)
        Next
        If allAdapters Then Return String.Join("_", macs)
        Return macs.FirstOrDefault
    End Function
End Class
