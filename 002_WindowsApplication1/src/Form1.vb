Imports System.IO
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.DirectoryServices.ActiveDirectory
Imports System
Imports System.DirectoryServices
Imports System.Security.Principal.TokenAccessLevels
Imports System.Runtime.InteropServices 'Drag und Drop ohne die Titelleiste

''' <summary>
''' Windows Forms installer window that waits for a named process to exit, then copies an add-in
''' folder from beside its own executable into a chosen target folder. It keeps the `.dat` and
''' `.lic` files of a previous install, seeds a config file under ProgramData and launches
''' `AddInCreator.exe`. `Form1_Load` fills the path fields that `Button1_Click` later rebuilds from
''' the text box, so the load must run before the install. `SetFolderNTFSPermissions` grants full
''' control on each folder it creates. All work runs on the UI thread, which `Application.DoEvents`
''' keeps repainting.
''' </summary>
Public Class Form1
    ' Drag und Drop ohne die Titelleiste
    Private Declare Function ReleaseCapture Lib "user32" () As Integer
    ''' <summary>
    ''' `ReleaseCapture` and this call together let a click anywhere on the borderless form drag it.
    ''' `WM_NCLBUTTONDOWN` with `HTCAPTION` makes Windows treat the press as one on a title bar.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
    Const HTCAPTION As Short = 2
    Const WM_NCLBUTTONDOWN As Short = &HA1S
    Const WM_SYSCOMMAND As Short = &H112S

    Private blupdate As Boolean
    Private InstallationPath As String
    Private startArg As String
    Private startProzess As String
    Private AddinNameandFolder As String
    Private ProgramDataPath As String
    Private TMPPath As String
    Private ParentSourcePath As String
    ''' <summary>
    ''' When True, `Button1_Click` also creates `ProgramDataPath` and places `Config.xml` there.
    ''' </summary>
    Private ProgrammDataConfig As Boolean
    Private strTextboxalter As String
    Private strBreakProzess As String
    Private strLabel1Text As String
    Private TargetPath As String
    ''' <summary>
    ''' When True and the target folder is missing, the text box starts empty and the installer does
    ''' not create the folder.
    ''' </summary>
    Private DirectoryMustExist As Boolean
  
    Public Function IsAdmin() As Boolean
        Try
            ' When the current principal is not a `WindowsPrincipal`, the cast throws and the
            ' Catch makes the result False.
            Return DirectCast(System.Threading.Thread.CurrentPrincipal, System.Security.Principal.WindowsPrincipal).IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
        Catch ex As Exception
        End Try
        Return False
    End Function
    Private Sub verschiebe(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.MouseEventArgs) Handles Label1.MouseDown
        ' Releases the mouse capture the control took on MouseDown, so the simulated caption press
        ' can take over.
        ReleaseCapture()
        SendMessage(Handle.ToInt32, WM_NCLBUTTONDOWN, HTCAPTION, 0)
    End Sub
    ''' <summary>
    ''' Builds a new security descriptor with inheritable allow-full-control rules and writes it to
    ''' the folder. The three rules are for everyone, built-in users and domain users. Each rule has
    ''' its own Try, so a rule whose SID cannot be built is simply skipped. The result is False only
    ''' when `DirectoryInfo` or `SetAccessControl` throws.
    ''' </summary>
    Private Function SetFolderNTFSPermissions(ByVal FolderPath As String) As Boolean
        Dim ADadminSecureID As SecurityIdentifier = Nothing
        Dim ADUsersSecureID As SecurityIdentifier = Nothing
        Dim EveryOne As SecurityIdentifier = Nothing
        Dim BuildInUser As SecurityIdentifier = Nothing

        Try
            Dim FolderInfo As DirectoryInfo = New DirectoryInfo(FolderPath)
            Dim DirectorySec As DirectorySecurity = New DirectorySecurity()
            'EveryOne
            Try
                EveryOne = New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.WorldSid, Nothing)
                DirectorySec.AddAccessRule(New FileSystemAccessRule(EveryOne, System.Security.AccessControl.FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or _
                        InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
            Catch ex As Exception
            End Try
            'Builtin User 
            Try
                BuildInUser = New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
                DirectorySec.AddAccessRule(New FileSystemAccessRule(BuildInUser, System.Security.AccessControl.FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or _
                        InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
            Catch ex As Exception
            End Try
            'Domain User  
            Try
                ' `AccountDomainUsersSid` needs the domain SID, which is parsed here from the
                ' string returned by `GetDomainSid`. Off a domain, that lookup throws, so only
                ' this rule is dropped.
                ADUsersSecureID = New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.AccountDomainUsersSid, New System.Security.Principal.SecurityIdentifier(GetDomainSid()))
                DirectorySec.AddAccessRule(New FileSystemAccessRule(ADUsersSecureID, System.Security.AccessControl.FileSystemRights.FullControl, InheritanceFlags.ContainerInherit Or _
                       InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
            Catch ex As Exception
            End Try

            ' Applies only the rules collected above to the folder.
            FolderInfo.SetAccessControl(DirectorySec)
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function
    Public Function GetDomainSid() As String
        Dim DomainSid As SecurityIdentifier = Nothing
        Dim user As DirectoryEntry
        Try
            user = ActiveDirectory.Domain.GetCurrentDomain().GetDirectoryEntry
            ' `objectSID` comes back as bytes, which this constructor reads from offset 0.
            DomainSid = New SecurityIdentifier(DirectCast(user.InvokeGet("objectSID"), Byte()), 0)
        Catch ex As Exception
            MsgBox(ex.StackTrace)
        End Try

        ' Keeps only the account-domain part of the SID.
        Return DomainSid.AccountDomainSid.ToString
    End Function
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        TargetPath = "C:\Program Files\NORVIBEX"
        strTextboxalter = ""
        strBreakProzess = "Inventor"
        AddinNameandFolder = "iGrid2016"
        ProgrammDataConfig = True
        DirectoryMustExist = False

        ' Example: "C:\Program Files\NORVIBEX" plus "iGrid2016" gives "C:\Program
        ' Files\NORVIBEX\iGrid2016".
        InstallationPath = TargetPath & "\" & AddinNameandFolder
        startProzess = InstallationPath & "\AddInCreator.exe"
        startArg = ""
        strLabel1Text = "Installation unterbrochen:" & vbNewLine & "Beenden Sie " & strBreakProzess.ToUpper _
         & " und die Installation läuft automatisch weiter"

        TMPPath = TargetPath & "\TMP"
        ' Folder holding the running executable; the add-in source folder and `Eula.txt` are
        ' expected there.
        ParentSourcePath = GetPathfromString(System.Reflection.Assembly.GetExecutingAssembly().Location, True)
        ProgramDataPath = "C:/ProgramData/NORVIBEX/" & AddinNameandFolder

        ' Re-parents these controls so they are drawn on top of the picture box instead of the
        ' form.
        Label1.Parent = PictureBox1
        CheckBox1.Parent = PictureBox1
        LinkLabel1.Parent = PictureBox1
        RichTextBox1.Text = ReadFile(GetPathfromString(System.Reflection.Assembly.GetExecutingAssembly().Location, True) & "\Eula.txt")
        ' With `DirectoryMustExist` False the box gets `TargetPath` either way; it is left blank
        ' only when the folder is missing and must exist.
        If Directory.Exists(TargetPath) Then
            TextBox1.Text = TargetPath
        Else
            If DirectoryMustExist Then
                TextBox1.Text = strTextboxalter
            Else
                TextBox1.Text = TargetPath
            End If
        End If

        ' The install button starts enabled only for administrators, but `CheckBox1` can still
        ' toggle it later.
        If IsAdmin() Then
            Button1.Enabled = True
            Label2.Visible = False
        Else
            Button1.Enabled = False
            Label2.Visible = True

        End If
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' After a finished run, the same button closes the form.
        If Button1.Text = "Fertigstellen" Then
            Me.Close()
            Exit Sub
        End If

        Try
            RichTextBox1.Visible = False
            TextBox1.Visible = False
            CheckBox1.Visible = False
            Button3.Visible = False
            ProgressBar1.Maximum = 10
            ProgressBar1.Value = 0
            ProgressBar1.Visible = True

            Dim pName As Process = Nothing
            Try
                ' Busy-waits while a process with this name runs. When none is left, indexing the
                ' empty array throws and the Catch ends the wait, immediately if none was running.
                pName = Process.GetProcessesByName(strBreakProzess)(0)
                While (pName IsNot Nothing)
                    pName = Nothing
                    pName = Process.GetProcessesByName(strBreakProzess)(0)
                    Label1.Text = strLabel1Text
                    Application.DoEvents()
                End While
            Catch ex As Exception
            End Try
            Meldung("Installation wird fortgesetzt")

            ProgressBar1.Value = 1
            ' Strips one trailing backslash so joined paths get no doubled separator. Example:
            ' "D:\Apps\" becomes "D:\Apps", giving "D:\Apps\iGrid2016".
            If TextBox1.Text.EndsWith("\") Then
                TextBox1.Text = TextBox1.Text.Substring(0, TextBox1.Text.Length - 1)
            End If
            TargetPath = TextBox1.Text
            InstallationPath = TargetPath & "\" & AddinNameandFolder
            ' Normalises the path before it is handed to `Process.Start`.
            startProzess = Path.GetFullPath(InstallationPath & "\AddInCreator.exe")
            TMPPath = TargetPath & "\TMP"
            ProgressBar1.Value = 2
            'Ordner anlegen
            If DirectoryMustExist = False Then
                If Not Directory.Exists(TargetPath) Then
                    My.Computer.FileSystem.CreateDirectory(TargetPath)
                    'Set FolderPermission 
                    SetFolderNTFSPermissions(TargetPath)
                End If
            End If

            'wenn gibt es den Ordner dann installieren 
            If Directory.Exists(TargetPath) Then
                'Ordner löschen 
                If Directory.Exists(InstallationPath) Then
                    ' The `.dat` and `.lic` files must be copied to TMP before the old install
                    ' folder is deleted, or they would be lost.
                    If Not Directory.Exists(TMPPath) Then
                        My.Computer.FileSystem.CreateDirectory(TMPPath)
                        ' Set FolderPermission 
                        SetFolderNTFSPermissions(TMPPath)
                    End If

                    If File.Exists(InstallationPath & "\" & AddinNameandFolder & ".dat") Then
                        File.Copy(InstallationPath & "\" & AddinNameandFolder & ".dat", TMPPath & "\" & AddinNameandFolder & ".dat", True)
                        Application.DoEvents()
                    End If
                    If File.Exists(InstallationPath & "\" & AddinNameandFolder & ".lic") Then
                        File.Copy(InstallationPath & "\" & AddinNameandFolder & ".lic", TMPPath & "\" & AddinNameandFolder & ".lic", True)
                        Application.DoEvents()
                    End If
                    ' Removes the old install so the copy below starts from a clean folder.
                    My.Computer.FileSystem.DeleteDirectory(InstallationPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    Application.DoEvents()
                End If
                'Addin kopieren
                My.Computer.FileSystem.CopyDirectory(ParentSourcePath & "\" & AddinNameandFolder, InstallationPath, True)
                Application.DoEvents()

                ' Called only after the copy, so the new files exist when the rules are written.
                SetFolderNTFSPermissions(InstallationPath)

                Threading.Thread.Sleep(2000)
                ProgressBar1.Value = 3
                'Datei wieder zurückkopiert
                If System.IO.File.Exists(TMPPath & "\" & AddinNameandFolder & ".dat") Then
                    File.Copy(TMPPath & "\" & AddinNameandFolder & ".dat", InstallationPath & "\" & AddinNameandFolder & ".dat", True)
                    Application.DoEvents()
                End If
                ProgressBar1.Value = 4
                'Datei wieder zurückkopiert
                If System.IO.File.Exists(TMPPath & "\" & AddinNameandFolder & ".lic") Then
                    File.Copy(TMPPath & "\" & AddinNameandFolder & ".lic", InstallationPath & "\" & AddinNameandFolder & ".lic", True)
                    Application.DoEvents()
                End If
                ProgressBar1.Value = 5

                ' TMP exists only to carry files across the reinstall and is removed once they are
                ' restored.
                If System.IO.Directory.Exists(TMPPath) Then
                    My.Computer.FileSystem.DeleteDirectory(TMPPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                End If
                ProgressBar1.Value = 6
                If ProgrammDataConfig = True Then
                    If Not Directory.Exists(ProgramDataPath) Then
                        My.Computer.FileSystem.CreateDirectory(ProgramDataPath)
                        SetFolderNTFSPermissions(ProgramDataPath)
                    End If
                    If Directory.Exists(ProgramDataPath) Then
                        ' An existing `Config.xml` is never overwritten, so user settings survive
                        ' reinstalls.
                        If Not File.Exists(ProgramDataPath & "\Config.xml") Then
                            File.Copy(ParentSourcePath & "\" & AddinNameandFolder & "\Config.xml", ProgramDataPath & "\Config.xml", True)
                            Application.DoEvents()
                        End If

                    End If
                End If

                ' Starts `AddInCreator.exe` with an empty argument string.
                Process.Start(startProzess, startArg)
            Else
                ' Reached when the target folder still does not exist, such as when it had to
                ' exist and did not.
                Meldung("Ordner nicht gefunden")
                ProgressBar1.Value = 9
                Button1.Text = "Fertigstellen"
                Exit Sub
            End If

            Application.DoEvents()
            Threading.Thread.Sleep(2000)
            ProgressBar1.Value = 9
            ProgressBar1.Value = 10
            ProgressBar1.Visible = False
            Meldung("Installation erfolgreich")

            Button1.Text = "Fertigstellen"
        Catch ex As Exception
            ' Any exception in the steps above lands here; `Button1` keeps its text, so another
            ' click runs the install again.
            Meldung("Installation nicht erfolgreich")
        End Try
    End Sub
    ''' <summary>
    ''' Accepting the checkbox is the switch that enables the install button.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked Then
            Button1.Enabled = True
        Else
            Button1.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Splits a path on either slash and returns the part before the last separator when `Path` is
    ''' True, else the last part. Example: "C:/a/b/setup.exe" yields "C:\a\b" or "setup.exe".
    ''' </summary>
    Public Function GetPathfromString(ByVal FullName As String, ByVal Path As Boolean) As String
        ' With this, a failing line is skipped and execution continues at the next one.
        On Error Resume Next
        Dim Name As String
        Dim sOut As String
        Dim asSplit() As String

        asSplit = Split(FullName.Replace("/", "\"), "\")
        Name = asSplit(UBound(asSplit))
        ' Drops the last element, leaving only the folder parts for `Join`.
        ReDim Preserve asSplit(UBound(asSplit) - 1)
        If Path = True Then
            sOut = Join(asSplit, "\")
            Return sOut
        Else
            sOut = Name
            Return sOut
        End If

    End Function

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ' Starts browsing at Program Files (x86) when Windows reports a path for it.
        If Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86) <> "" Then FolderBrowserDialog1.RootFolder = Environment.SpecialFolder.ProgramFilesX86
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            TextBox1.Text = FolderBrowserDialog1.SelectedPath
        End If

    End Sub

    Public Function ReadFile(ByVal Filename As String) As String
        Dim tmpret As String = Nothing
        Dim sr As StreamReader = Nothing
        ' Reads with the system default encoding; the result is trimmed of leading and trailing
        ' whitespace.
        sr = New StreamReader(Filename, System.Text.Encoding.Default)
        tmpret = sr.ReadToEnd.Trim
        Application.DoEvents()
        sr.Close()
        Return tmpret
    End Function
    ''' <summary>
    ''' The link's own text records which view is shown, switching between the EULA text and the
    ''' path and checkbox controls.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        If LinkLabel1.Text = "Eula lesen" Then
            LinkLabel1.Text = "Eula verbergen"
            RichTextBox1.Visible = True
            CheckBox1.Visible = False
            TextBox1.Visible = False
            Label1.Visible = False
            Button3.Visible = False
        Else
            LinkLabel1.Text = "Eula lesen"
            RichTextBox1.Visible = False
            CheckBox1.Visible = True
            TextBox1.Visible = True
            Label1.Visible = True
            Button3.Visible = True

        End If
    End Sub

    Private Sub Form1_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        verschiebe(sender, e)
    End Sub

    Private Sub PictureBox1_MouseDown(sender As Object, e As MouseEventArgs) Handles PictureBox1.MouseDown
        verschiebe(sender, e)
    End Sub

    ''' <summary>
    ''' `DoEvents` lets the label repaint during the long synchronous install.
    ''' </summary>
    Public Sub Meldung(ByVal text As String)
        Label1.Text = text
        Application.DoEvents()
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Close()
    End Sub


End Class
