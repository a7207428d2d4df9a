' Stand-in for the Fabric installer, the outside program that Install Modloader downloads from the mod host and runs.
' It installs no loader: it leaves in the Minecraft folder a trace that the loader was installed, and exits.
Module Program
    Sub Main()
        Dim MinecraftPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".minecraft")
        IO.Directory.CreateDirectory(MinecraftPath)
        IO.File.WriteAllText(IO.Path.Combine(MinecraftPath, "fabric-loader-installed"), Date.Now.ToString("s"))
    End Sub
End Module
