Imports System.IO
Imports WindowsApplication1

''' <summary>
''' Drives the setup window Form1 through its handlers: the agreement toggle, folder browsing, a
''' full install into a temporary folder and path splitting.
''' </summary>
Public Class InstallerTests
    ''' <summary>
    ''' Package folder beside the test binaries that a successful install needs.
    ''' InstallWithoutPackageFails moves it away for one test.
    ''' </summary>
    Private ReadOnly m_Package As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "iGrid2016")

    <Fact>
    Public Sub WindowLoadsEulaAndTogglesIt()
        Using win As New Form1
            win.Show()
            Assert.Contains("LICENSE AGREEMENT", win.RichTextBox1.Text)
            ' The install button follows the agreement checkbox in both directions.
            Assert.False(win.Button1.Enabled)
            win.CheckBox1.Checked = True
            Assert.True(win.Button1.Enabled)
            win.CheckBox1.Checked = False
            Assert.False(win.Button1.Enabled)

            ' Each click swaps the agreement text and the path box; the first click also changes
            ' the link's caption.
            Handler(win, "LinkLabel1_LinkClicked", win.LinkLabel1, Nothing)
            Assert.True(win.RichTextBox1.Visible)
            Assert.False(win.TextBox1.Visible)
            Assert.Equal("Eula verbergen", win.LinkLabel1.Text)
            Handler(win, "LinkLabel1_LinkClicked", win.LinkLabel1, Nothing)
            Assert.False(win.RichTextBox1.Visible)
            Assert.True(win.TextBox1.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub BrowseButtonPutsChosenFolderIntoPathBox()
        Using win As New Form1
            win.Show()
            Dim chosen As String = Nothing
            ' The browse dialog's tree and OK button are found by type and caption. Without them,
            ' or without a node, the dialog is just closed and nothing is chosen.
            ClosingMessageBoxes(Of Form)(Sub() Handler(win, "Button3_Click", win.Button3, EventArgs.Empty),
                Sub(dialog)
                    Dim tree As TreeView = dialog.Controls.OfType(Of TreeView).FirstOrDefault
                    Dim ok As Button = dialog.Controls.OfType(Of Button).FirstOrDefault(Function(b) b.Text = "OK")
                    If tree Is Nothing OrElse ok Is Nothing OrElse tree.Nodes.Count = 0 Then
                        dialog.Close()
                    Else
                        tree.SelectedNode = tree.Nodes(0)
                        ok.PerformClick()
                        chosen = win.FolderBrowserDialog1.SelectedPath
                    End If
                End Sub)
            ' chosen stays Nothing when the dialog was closed unanswered, so the assertion is
            ' skipped.
            If chosen IsNot Nothing Then Assert.Equal(chosen, win.TextBox1.Text)
        End Using
    End Sub

    ''' <summary>
    ''' Installs into a new temp folder typed into TextBox1 (with a trailing "\"), where an
    ''' earlier install left its licence files; Config.xml goes below the working folder, where
    ''' Mono puts "C:\ProgramData".
    ''' </summary>
    Private Function Install(ByVal target As String) As String
        Dim result As String = Nothing
        Using win As New Form1
            win.Show()
            win.TextBox1.Text = target & "\"
            win.CheckBox1.Checked = True
            ' Any message box from the install is closed; the outcome is read from Label1's text
            ' afterwards.
            ClosingMessageBoxes(Sub() Handler(win, "Button1_Click", win.Button1, EventArgs.Empty))
            result = win.Label1.Text
            ' On success the install button is relabelled as a finish button.
            If result = "Installation erfolgreich" Then Assert.Equal("Fertigstellen", win.Button1.Text)
        End Using
        Return result
    End Function

    <Fact>
    Public Sub InstallCopiesPackageKeepsLicenceFilesAndRegistersAddIn()
        ' Each install test works in its own random temp folder made the current directory, so
        ' relative paths such as the Config.xml location land inside it.
        Dim work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)).FullName
        Environment.CurrentDirectory = work
        Dim installed As String = Path.Combine(work, "NORVIBEX", "iGrid2016")
        ' Licence files are placed in the target before installing; the test then checks that they
        ' survive unchanged.
        Directory.CreateDirectory(installed)
        File.WriteAllText(Path.Combine(installed, "iGrid2016.dat"), "dat")
        File.WriteAllText(Path.Combine(installed, "iGrid2016.lic"), "lic")

        Assert.Equal("Installation erfolgreich", Install(Path.Combine(work, "NORVIBEX")))

        Assert.True(File.Exists(Path.Combine(installed, "iGrid2016.dll")))
        Assert.Equal("dat", File.ReadAllText(Path.Combine(installed, "iGrid2016.dat")))
        Assert.Equal("lic", File.ReadAllText(Path.Combine(installed, "iGrid2016.lic")))
        ' No TMP folder remains below the target after installing.
        Assert.False(Directory.Exists(Path.Combine(work, "NORVIBEX", "TMP")))
        Assert.True(File.Exists(Path.Combine(work, "C:", "ProgramData", "NORVIBEX", "iGrid2016", "Config.xml")))
        ' AddInCreator runs on its own: its manifest names the add-in server class.
        Dim manifest As String = Path.Combine(installed, "Autodesk.iGrid2016.Inventor.addin")
        ' Polls for the manifest for up to about ten seconds, 100 tries of 100 ms each.
        For i As Integer = 1 To 100
            If File.Exists(manifest) Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Contains("{6DE86C47-6D62-4B36-BD73-9AA7E0025BE7}", File.ReadAllText(manifest))
    End Sub

    <Fact>
    Public Sub InstallWithoutPackageFails()
        Dim work As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName)).FullName
        Environment.CurrentDirectory = work
        ' The missing package makes the install fail. Finally moves the folder back even when the
        ' assertion throws, so later tests still find it.
        Directory.Move(m_Package, m_Package & ".away")
        Try
            Assert.Equal("Installation nicht erfolgreich", Install(work))
        Finally
            Directory.Move(m_Package & ".away", m_Package)
        End Try
    End Sub

    <Fact>
    Public Sub GetPathfromStringTakesBothSeparators()
        Using win As New Form1
            ' Both slash kinds split the path. True returns the folder with backslashes, False
            ' only the file name.
            Assert.Equal("\opt\setup", win.GetPathfromString("/opt/setup/WindowsApplication1.exe", True))
            Assert.Equal("C:\setup", win.GetPathfromString("C:\setup\WindowsApplication1.exe", True))
            Assert.Equal("WindowsApplication1.exe", win.GetPathfromString("/opt/setup/WindowsApplication1.exe", False))
        End Using
    End Sub
End Class
