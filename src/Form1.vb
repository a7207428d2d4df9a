Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Public Class Form1
    ''' <summary>
    ''' One SFTP client is shared by every download; a call with ConnectDisconnect True opens and
    ''' closes it, and nested calls pass False so they reuse the connection their caller opened.
    ''' </summary>
    Private ReadOnly client As New SftpClient("sftp.modhost.example", "modsync", "YOUR_SFTP_PASSWORD")
    ''' <summary>
    ''' Each local folder path ends with a backslash, so file names are joined to it by plain
    ''' concatenation.
    ''' </summary>
    Private ReadOnly AppDataPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\MMM\"
    Private ReadOnly MinecraftPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\.minecraft\"
    Private ReadOnly ManagerPath As String = AppDataPath & "Manager\"
    Private ReadOnly FilesPath As String = AppDataPath & "Files\"
    Private ReadOnly ModsPath As String = MinecraftPath & "mods\"
    Private ReadOnly ConfigPath As String = MinecraftPath & "config\"
    Private ReadOnly ShaderPath As String = MinecraftPath & "shaderpacks\"
    ''' <summary>
    ''' The remote base ends with a slash, so the "/config/" and "/shaderpacks/" suffixes in
    ''' InstallMods_lbl_Click produce a doubled slash in the remote path.
    ''' </summary>
    Private ReadOnly VPSPath As String = "/home/modsync/Files/"
    ''' <summary>
    ''' Install handlers clear CanClose while they run, and Form1_KeyDown checks it, so Escape
    ''' cannot close the form in the middle of an install.
    ''' </summary>
    Private CanClose As Boolean = True

    ''' <summary>
    ''' The collection has to stay alive as long as the label fonts built from its families are in
    ''' use.
    ''' </summary>
    Dim pfc As New Drawing.Text.PrivateFontCollection()

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        FormBorderStyle = FormBorderStyle.None
        ' Every folder is created up front, so later writes and downloads into it cannot fail
        ' because the directory is missing.
        If IO.Directory.Exists(AppDataPath) = False Then IO.Directory.CreateDirectory(AppDataPath)
        If IO.Directory.Exists(FilesPath) = False Then IO.Directory.CreateDirectory(FilesPath)
        If IO.Directory.Exists(ManagerPath) = False Then IO.Directory.CreateDirectory(ManagerPath)
        If IO.Directory.Exists(ModsPath) = False Then IO.Directory.CreateDirectory(ModsPath)
        If IO.Directory.Exists(ConfigPath) = False Then IO.Directory.CreateDirectory(ConfigPath)
        If IO.Directory.Exists(ShaderPath) = False Then IO.Directory.CreateDirectory(ShaderPath)

        ' The embedded font is written to disk on each load and loaded from that file; Families(0)
        ' requires the file to yield at least one family.
        IO.File.WriteAllBytes(FilesPath & "Minecraftia.ttf", My.Resources.Minecraftia)
        pfc.AddFontFile(FilesPath & "Minecraftia.ttf")
        InstallMods_lbl.Font = New Drawing.Font(pfc.Families(0), 18, Drawing.FontStyle.Regular)
        InstallModloader_lbl.Font = New Drawing.Font(pfc.Families(0), 18, Drawing.FontStyle.Regular)
        Info_lbl.Font = New Drawing.Font(pfc.Families(0), 18, Drawing.FontStyle.Regular)
        updatemanager_lbl.Font = New Drawing.Font(pfc.Families(0), 18, Drawing.FontStyle.Regular)

        ' Form1_Shown reads both server version files, so these downloads must finish during Load,
        ' before the form is shown.
        DownloadFile(FilesPath & "ModVerServer", VPSPath & "mods/inf/ModVerServer", True)
        DownloadFile(ManagerPath & "AppVerServer", VPSPath & "manager/AppVer", True)
        ' oldMMM.exe is the file that updatemanager_lbl_Click renamed the previous executable to,
        ' and it is removed on the next start.
        If IO.File.Exists(ManagerPath & "oldMMM.exe") Then FileIO.FileSystem.DeleteFile(ManagerPath & "oldMMM.exe")
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' On first run "-" is written as the local version, so it differs from any server version
        ' other than "-" itself.
        If IO.File.Exists(ManagerPath & "AppVerLocal") = False Then IO.File.WriteAllText(ManagerPath & "AppVerLocal", "-")
        Dim AppVerLocal As String = IO.File.ReadAllText(ManagerPath & "AppVerLocal")
        Dim AppVerServer As String = IO.File.ReadAllText(ManagerPath & "AppVerServer")
        ' The comparison is an exact string match, so a trailing newline in only one of the files
        ' counts as a different version.
        If AppVerLocal = AppVerServer Then
            InstallMods_lbl.Enabled = True
            InstallModloader_lbl.Enabled = True
            updatemanager_lbl.Enabled = False

            updatemanager_lbl.Text = "Local: " & AppVerLocal & vbCrLf &
                                   "Server: " & AppVerServer
        Else
            InstallMods_lbl.Enabled = False
            InstallModloader_lbl.Enabled = False
            updatemanager_lbl.Enabled = True

            updatemanager_lbl.Text = "Install / Update" & vbCrLf &
                                   "Local: " & AppVerLocal & vbCrLf &
                                   "Server: " & AppVerServer
        End If

        ' The mod check only ever disables the install labels; for example, an outdated manager
        ' with current mods leaves only the update label enabled.
        If IO.File.Exists(FilesPath & "ModVer") = False Then IO.File.WriteAllText(FilesPath & "ModVer", "-")
        Dim ModVer As String = IO.File.ReadAllText(FilesPath & "ModVer")
        Dim ModVerServer As String = IO.File.ReadAllText(FilesPath & "ModVerServer")
        If ModVer = ModVerServer Then
            InstallMods_lbl.Enabled = False
            InstallModloader_lbl.Enabled = False
        End If

        Info_lbl.Text = "Local Mods: " & ModVer & vbCrLf &
                        "Server Mods: " & ModVerServer
    End Sub

    Private Sub InstallMods_lbl_Click(sender As Object, e As EventArgs) Handles InstallMods_lbl.Click
        CanClose = False
        InstallMods_lbl.Text = "Downloading" & vbCrLf & "Modlist..."
        DownloadFile(FilesPath & "mods.txt", VPSPath & "mods/inf/mods.txt", True)
        Dim localfiles As String() = IO.Directory.GetFiles(ModsPath)
        ' Each line of mods.txt is taken as a bare file name and matched exactly, with case
        ' counting, against the local names.
        Dim serverfiles As String() = IO.File.ReadAllLines(FilesPath & "mods.txt")
        Dim keptfiles As New List(Of String)

        InstallMods_lbl.Text = "Checking" & vbCrLf & "Local Mods..."
        For Each file In localfiles
            file = IO.Path.GetFileName(file)
            ' Example: local a.jar and b.jar with a list of a.jar and c.jar deletes b.jar, keeps
            ' a.jar and then downloads only c.jar.
            If serverfiles.Contains(file) Then
                keptfiles.Add(file)
            Else
                IO.File.Delete(ModsPath & file)
            End If

        Next

        InstallMods_lbl.Text = "Downloading" & vbCrLf & "Server Mods..."
        For Each file In serverfiles
            If keptfiles.Contains(file) Then
            Else
                ' Each missing mod opens and closes its own connection because ConnectDisconnect
                ' is True.
                DownloadFile(ModsPath & file, VPSPath & "mods/" & file, True)
            End If
        Next
        ' The directory downloads overwrite files that share a name, but they leave local files
        ' that are absent on the server untouched.
        DownloadDirectory(ConfigPath, VPSPath & "/config/", True)
        DownloadDirectory(ShaderPath, VPSPath & "/shaderpacks/", True)
        InstallMods_lbl.Text = "Mods" & vbCrLf & "installed"
        ' The server version is copied to ModVer only after every download above has succeeded.
        IO.File.WriteAllText(FilesPath & "ModVer", IO.File.ReadAllText(FilesPath & "ModVerServer"))

        InstallMods_lbl.Enabled = False
        Info_lbl.Text = "Local: " & IO.File.ReadAllText(FilesPath & "ModVer") & vbCrLf &
                        "Server: " & IO.File.ReadAllText(FilesPath & "ModVerServer")
        CanClose = True
    End Sub

    Private Sub InstallModloader_lbl_Click(sender As Object, e As EventArgs) Handles InstallModloader_lbl.Click
        CanClose = False
        InstallModloader_lbl.Text = "Downloading..."
        DownloadFile(FilesPath & "fabric.exe", VPSPath & "installer/fabric.exe", True)
        InstallModloader_lbl.Text = "Installing..."
        ' WaitForExit blocks this handler until the installer process exits, so the label changes
        ' to installed only after that.
        Process.Start(FilesPath & "fabric.exe").WaitForExit()
        InstallModloader_lbl.Text = "Modloader" & vbCrLf & "installed"
        InstallModloader_lbl.Enabled = False
        CanClose = True
    End Sub

    Private Sub updatemanager_lbl_Click(sender As Object, e As EventArgs) Handles updatemanager_lbl.Click
        ' The executable is renamed rather than deleted, and Form1_Load deletes the renamed copy
        ' on the next start.
        If IO.File.Exists(ManagerPath & "MMM.exe") Then FileIO.FileSystem.RenameFile(ManagerPath & "MMM.exe", "oldMMM.exe")
        DownloadFile(ManagerPath & "MMM.exe", VPSPath & "manager/MMM.exe", True)
        ' The library is downloaded only when it is absent, so an existing copy is never replaced.
        If IO.File.Exists(ManagerPath & "Renci.SshNet.dll") = False Then DownloadFile(ManagerPath & "Renci.SshNet.dll", VPSPath & "manager/Renci.SshNet.dll", True)


        ' The late-bound WScript.Shell object creates a desktop shortcut that points to the newly
        ' downloaded executable in the manager folder.
        Dim Shortcut = CreateObject("WScript.Shell").CreateShortcut(FileIO.SpecialDirectories.Desktop & "\MMM.lnk")
        Shortcut.TargetPath = ManagerPath & "MMM.exe"
        Shortcut.WindowStyle = 1
        Shortcut.Save()

        ' The local version is recorded before exit, so on the next start Form1_Shown finds a
        ' match and enables the install labels.
        IO.File.WriteAllText(ManagerPath & "AppVerLocal", IO.File.ReadAllText(ManagerPath & "AppVerServer"))
        MsgBox("Anwendung muss neu gerstartet werden!" & vbCrLf &
               "Eine Verknüpfung MMM.exe befindet sich jetzt auf deinen Desktop")
        Application.Exit()

    End Sub


    ''' <summary>
    ''' Returns True when the download succeeds; any failure removes the local file and rethrows the
    ''' exception, and the connection is still closed in Finally when this call opened it.
    ''' </summary>
    Public Function DownloadFile(DownloadPath As String, SSHPath As String, Optional ConnectDisconnect As Boolean = False, Optional ExtractPath As String = "")
        If ConnectDisconnect Then client.Connect()
        Try
            ' FileMode.Create truncates an existing file, so a failed transfer would leave a
            ' partial file, which is why the Catch block deletes it.
            Using fileStream As New System.IO.FileStream(DownloadPath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                client.DownloadFile(SSHPath, fileStream)
            End Using
        Catch
            IO.File.Delete(DownloadPath)
            Throw
        Finally
            If ConnectDisconnect Then client.Disconnect()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Mirrors a remote tree recursively: files are downloaded and subfolders are created locally
    ''' and then descended into, with inner calls reusing the connection opened by the outermost
    ''' call.
    ''' </summary>
    Public Function DownloadDirectory(DownloadPath As String, SSHPath As String, Optional ConnectDisconnect As Boolean = False, Optional ExtractPath As String = "")
        If ConnectDisconnect Then client.Connect()
        Try
            Dim files As IEnumerable(Of SftpFile) = client.ListDirectory(SSHPath)
            For Each file In files
                ' Symbolic links fall through to the Else branch, so they are created as local
                ' folders and listed as directories.
                If file.IsDirectory = False AndAlso file.IsSymbolicLink = False Then
                    DownloadFile(DownloadPath & "\" & file.Name, file.FullName)
                Else
                    ' The "." and ".." entries are skipped because recursing into them would
                    ' revisit the same or the parent folder without end.
                    If file.Name <> "." AndAlso file.Name <> ".." Then
                        Dim dir = IO.Directory.CreateDirectory(System.IO.Path.Combine(DownloadPath, file.Name))
                        DownloadDirectory(dir.FullName, file.FullName)
                    End If
                End If
            Next
        Finally
            If ConnectDisconnect Then client.Disconnect()
        End Try
        Return True
    End Function

    Private Declare Function SendMessageW Lib "User32.dll" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As IntPtr

    Private Declare Sub ReleaseCapture Lib "User32.dll" ()

    Private Sub Background_MouseDown(sender As Object, e As MouseEventArgs) Handles Background.MouseDown
        If e.Button = MouseButtons.Left Then
            ' Mouse capture is released before the message is sent to the form's own handle, so
            ' the background control no longer holds the mouse.
            ReleaseCapture()
            SendMessageW(Me.Handle, &HA1, 2, 0)
        End If
    End Sub

    Private Sub Form1_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Escape closes the form only when no install handler is running.
        If e.KeyCode = Keys.Escape And CanClose = True Then Close()
    End Sub

    Private Sub Info_lbl_Click(sender As Object, e As EventArgs) Handles Info_lbl.Click
        ' A Ctrl+click on the info label re-enables all three action labels, regardless of what
        ' the version checks decided.
        If My.Computer.Keyboard.CtrlKeyDown() Then
            InstallMods_lbl.Enabled = True
            InstallModloader_lbl.Enabled = True
            updatemanager_lbl.Enabled = True
        End If
    End Sub
End Class
