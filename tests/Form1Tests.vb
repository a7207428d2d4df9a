' Each test runs MMM's Form1 against the mod host of stubs/, on a sample that it lays there, with its own ApplicationData
' and Desktop: folders of its own under the temp folder, never a real .minecraft.
Public Class Form1Tests
    ''' <summary>
    ''' Unlike the per-test paths below, Host is fixed and shared by every test, so each test writes
    ''' its Id into what it lays there and its assertions match only its own content.
    ''' </summary>
    Private Const Host As String = "/home/modsync/Files/"
    ''' <summary>
    ''' xUnit makes a fresh instance for each test, so every test gets a new dash-free Guid and its
    ''' own Root under the temp folder.
    ''' </summary>
    Private ReadOnly Id As String = Guid.NewGuid().ToString("N")
    Private ReadOnly Root As String = IO.Path.Combine(IO.Path.GetTempPath(), "MMM.Tests", Id)
    ''' <summary>
    ''' Files, Manager and Minecraft end in a slash so that tests can append file names by plain
    ''' concatenation.
    ''' </summary>
    Private ReadOnly Files As String = Root & "/MMM/Files/"
    Private ReadOnly Manager As String = Root & "/MMM/Manager/"
    Private ReadOnly Minecraft As String = Root & "/.minecraft/"

    Public Sub New()
        IO.Directory.CreateDirectory(Root & "/Desktop")
        ' Mono resolves ApplicationData from XDG_CONFIG_HOME, so MMM's .minecraft and MMM folders
        ' fall under Root; the desktop folder is created first because the shortcut is written
        ' into it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Root)
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Root & "/Desktop")
        ' Both server version files are laid before any test body runs, so a test decides which
        ' actions Form1 enables only through the local files it lays.
        Lay(Host & "manager/AppVer", "app-" & Id)
        Lay(Host & "mods/inf/ModVerServer", "mods-" & Id)
    End Sub

    ''' <summary>
    ''' Parent folders are created first because WriteAllText fails when the folder is missing.
    ''' </summary>
    Private Shared Sub Lay(Path As String, Text As String)
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(Path))
        IO.File.WriteAllText(Path, Text)
    End Sub

    Private Shared Function Started() As MMM.Form1
        Dim form As New MMM.Form1()
        form.Show()
        ' DoEvents lets the form's pending startup messages run before the caller reads label text
        ' or enabled state.
        Application.DoEvents()
        Return form
    End Function

    Private Shared Function Label(form As Form, Name As String) As Label
        ' The lookup is by control name, and the result is converted to Label; an unknown name
        ' gives Nothing.
        Return form.Controls(Name)
    End Function

    Private Shared Sub Click(form As Form, Name As String)
        ' OnClick is protected, so it is invoked through reflection; the handler runs
        ' synchronously, and anything it throws comes back wrapped by Invoke.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Label(form, Name), {EventArgs.Empty})
    End Sub

    ' xdotool acts on the X display as a person would; the form's events then run until Holds is true or 5 s have passed.
    Private Shared Function AfterX(Args As String, Holds As Func(Of Boolean)) As Boolean
        ' Waiting for xdotool to exit makes sure its input has been sent before the loop starts
        ' pumping events.
        Process.Start("xdotool", Args).WaitForExit()
        Dim Until = Date.Now.AddSeconds(5)
        Do Until Holds() OrElse Date.Now > Until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        ' Holds is checked once more, so a condition that becomes true at the deadline still
        ' counts.
        Return Holds()
    End Function

    Private Shared Function Centre(control As Control) As String
        Dim p = control.PointToScreen(New Drawing.Point(control.Width \ 2, control.Height \ 2))
        ' --sync makes xdotool wait until the pointer has reached these screen coordinates.
        Return "mousemove --sync " & p.X & " " & p.Y
    End Function

    Private Shared Function UpdateClicked(form As Form) As Integer
        Dim Messages = 0
        ' The timer ticks on the UI thread while the click handler is still running, which it can
        ' do only while something pumps messages, such as a modal dialog.
        Dim Answer As New Timer With {.Interval = 200, .Enabled = True}
        AddHandler Answer.Tick, Sub()
                                    ' The list is copied because closing a form changes OpenForms;
                                    ' each tick closes every form but the tested one, so one
                                    ' message box yields a count of 1.
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If f IsNot form Then f.Close() : Messages += 1
                                    Next
                                End Sub
        Assert.True(Label(form, "updatemanager_lbl").Enabled)
        Click(form, "updatemanager_lbl")
        ' Disposing the timer stops it from closing forms in later tests.
        Answer.Dispose()
        Return Messages
    End Function

    <Fact>
    Public Sub Start_ShowsServerVersions_EnablesActionsAsTheyCompare_RemovesOldMMM()
        Lay(Manager & "AppVerLocal", "app-" & Id)
        Lay(Manager & "oldMMM.exe", "old")
        ' The local app version equals the server's and no local ModVer exists, so only the update
        ' action should stay disabled.
        Dim form = Started()
        Assert.Equal("Local: app-" & Id & vbCrLf & "Server: app-" & Id, Label(form, "updatemanager_lbl").Text)
        Assert.Equal("Local Mods: -" & vbCrLf & "Server Mods: mods-" & Id, Label(form, "Info_lbl").Text)
        Assert.True(Label(form, "InstallMods_lbl").Enabled)
        Assert.True(Label(form, "InstallModloader_lbl").Enabled)
        Assert.False(Label(form, "updatemanager_lbl").Enabled)
        Assert.False(IO.File.Exists(Manager & "oldMMM.exe"))
        form.Close()
    End Sub

    <Fact>
    Public Sub InstallMods_RemovesStaleMods_KeepsSubfolders_DownloadsMissingOnes_CopiesConfigAndShaderpacks()
        Lay(Manager & "AppVerLocal", "app-" & Id)
        Lay(Minecraft & "mods/stale.jar", "stale")
        Lay(Minecraft & "mods/" & Id & "/data.txt", "data")
        Lay(Minecraft & "mods/kept.jar", "local")
        ' mods.txt lists kept.jar and the Id jar, so stale.jar must go, kept.jar keeps its local
        ' text, and only the Id jar is downloaded.
        Lay(Host & "mods/inf/mods.txt", "kept.jar" & vbLf & Id & ".jar")
        Lay(Host & "mods/" & Id & ".jar", "mod " & Id)
        Lay(Host & "config/" & Id & "/deep.toml", "deep " & Id)
        Lay(Host & "shaderpacks/" & Id & ".zip", "shader " & Id)
        Dim form = Started()
        Click(form, "InstallMods_lbl")
        Assert.False(IO.File.Exists(Minecraft & "mods/stale.jar"))
        Assert.Equal("local", IO.File.ReadAllText(Minecraft & "mods/kept.jar"))
        Assert.Equal("data", IO.File.ReadAllText(Minecraft & "mods/" & Id & "/data.txt"))
        Assert.Equal("mod " & Id, IO.File.ReadAllText(Minecraft & "mods/" & Id & ".jar"))
        Assert.Equal("deep " & Id, IO.File.ReadAllText(Minecraft & "config/" & Id & "/deep.toml"))
        Assert.Equal("shader " & Id, IO.File.ReadAllText(Minecraft & "shaderpacks/" & Id & ".zip"))
        Assert.Equal("mods-" & Id, IO.File.ReadAllText(Files & "ModVer"))
        Assert.False(Label(form, "InstallMods_lbl").Enabled)
        form.Close()
    End Sub

    <Fact>
    Public Sub InstallMods_LeavesNoFileWhereADownloadFailed()
        Lay(Manager & "AppVerLocal", "app-" & Id)
        ' The listed jar is never laid on the host, so its download fails.
        Lay(Host & "mods/inf/mods.txt", Id & ".jar")
        Dim form = Started()
        ' ThrowsAny accepts the exception wrapped by the reflective invoke.
        Assert.ThrowsAny(Of Exception)(Sub() Click(form, "InstallMods_lbl"))
        Assert.False(IO.File.Exists(Minecraft & "mods/" & Id & ".jar"))
        form.Close()
    End Sub

    <Fact>
    Public Sub InstallModloader_RunsTheDownloadedInstallerToItsEnd()
        Lay(Manager & "AppVerLocal", "app-" & Id)
        Dim form = Started()
        Click(form, "InstallModloader_lbl")
        Assert.True(IO.File.Exists(Files & "fabric.exe"))
        Assert.True(IO.File.Exists(Minecraft & "fabric-loader-installed"))
        Assert.Equal("Modloader" & vbCrLf & "installed", Label(form, "InstallModloader_lbl").Text)
        Assert.False(Label(form, "InstallModloader_lbl").Enabled)
        form.Close()
    End Sub

    <Fact>
    Public Sub Update_KeepsOldMMM_DownloadsNewOne_SavesShortcut_RecordsAppVersion()
        ' No AppVerLocal is laid, so the versions differ and only the update action is enabled.
        Lay(Manager & "MMM.exe", "old build")
        Lay(Host & "manager/MMM.exe", "build " & Id)
        Dim form = Started()
        Assert.False(Label(form, "InstallMods_lbl").Enabled)
        Assert.Equal(1, UpdateClicked(form))
        Assert.Equal("old build", IO.File.ReadAllText(Manager & "oldMMM.exe"))
        Assert.Equal("build " & Id, IO.File.ReadAllText(Manager & "MMM.exe"))
        Assert.True(IO.File.Exists(Manager & "Renci.SshNet.dll"))
        ' The shortcut file holds the desktop entry text, whose Exec line carries the new MMM
        ' path.
        Assert.Contains(Manager & "MMM.exe", IO.File.ReadAllText(Root & "/Desktop/MMM.lnk"))
        Assert.Equal("app-" & Id, IO.File.ReadAllText(Manager & "AppVerLocal"))
        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Update_KeepsPresentSshLibrary()
        Lay(Manager & "Renci.SshNet.dll", "present")
        UpdateClicked(Started())
        Assert.Equal("present", IO.File.ReadAllText(Manager & "Renci.SshNet.dll"))
    End Sub

    <Fact>
    Public Sub Escape_ClosesTheWindow()
        Dim form = Started()
        ' The pointer is moved onto the form first so the Escape key reaches its window.
        Assert.True(AfterX(Centre(form) & " key Escape", Function() form.IsDisposed))
    End Sub

    <Fact>
    Public Sub EqualVersionsLeaveAllActionsDisabled_CtrlClickOnVersionPanelEnablesThem()
        Lay(Manager & "AppVerLocal", "app-" & Id)
        Lay(Files & "ModVer", "mods-" & Id)
        Dim form = Started()
        Dim Actions = {"InstallMods_lbl", "InstallModloader_lbl", "updatemanager_lbl"}
        Assert.All(Actions, Sub(a) Assert.False(Label(form, a).Enabled))
        ' Ctrl stays held down through the click; the result is stored so that the keyup below
        ' runs before the assertion can fail, and Ctrl is not left pressed on the display.
        Dim Enabled = AfterX(Centre(Label(form, "Info_lbl")) & " keydown ctrl click 1", Function() Actions.All(Function(a) Label(form, a).Enabled))
        Process.Start("xdotool", "keyup ctrl").WaitForExit()
        Assert.True(Enabled)
        form.Close()
    End Sub
End Class
