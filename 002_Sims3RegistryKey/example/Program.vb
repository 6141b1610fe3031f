' Prints the game's install folder and the installed packs, as the registry library reads them.
Imports Sims3RegistryKey

Module Program
    Sub Main()
        Console.WriteLine("Install Dir: " & TS3Registry.Sims3InstallDir)
        For Each pack As TS3Key In TS3Registry.GetPackRegistrykey()
            Console.WriteLine("Pack: " & pack.Name)
        Next
    End Sub
End Module
