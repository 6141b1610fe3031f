Imports Microsoft.Win32
Imports Sims3RegistryKey

Public Class RegistryTests
    <Fact>
    Public Sub GivesThePacksAndTheInstallFolder()
        ' Four sub keys are made, but the pack list is expected to hold only the two expansion
        ' names, so the base game key and the Create a World Tool key must both be left out of it.
        Dim keys As String() = {"The Sims 3", "The Sims 3 World Adventures", "The Sims 3 Ambitions", "The Sims 3 Create a World Tool"}
        For Each key As String In keys
            Registry.LocalMachine.CreateSubKey("SOFTWARE\Sims\" & key).Close()
        Next
        Registry.LocalMachine.OpenSubKey("SOFTWARE\Sims\The Sims 3", True).SetValue("Install Dir", "/games/The Sims 3")
        Try
            ' Names are lowercased and sorted before they are compared, so neither their case nor
            ' the order of the keys matters.
            Assert.Equal({"the sims 3 ambitions", "the sims 3 world adventures"}, TS3Registry.GetPackRegistrykey().Select(Function(k) k.Name.ToLowerInvariant()).OrderBy(Function(n) n))
            Assert.Equal("/games/The Sims 3", TS3Registry.Sims3InstallDir)
        Finally
            For Each key As String In keys
                Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Sims\" & key)
            Next
        End Try
    End Sub
End Class
