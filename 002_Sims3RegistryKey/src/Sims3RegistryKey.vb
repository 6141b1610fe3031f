' Reads Sims 3 data from the local machine registry under SOFTWARE\Sims: one method wraps each
' pack subkey in a TS3Key, and a property returns the base game's install directory.
Imports Microsoft.Win32

Public Class TS3Registry

#Region "GetPackRegistrykey"
    Public Shared Function GetPackRegistrykey() As IList(Of TS3Key)
        Dim packs As New List(Of TS3Key)
        Dim TS3 As RegistryKey
        TS3 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Sims", False)
        ' 获取所有子键的名字
        Dim SubKey As String
        Dim subkeyList As String()
        subkeyList = TS3.GetSubKeyNames()
        For Each SubKey In subkeyList
            ' InStr returns 0 when "Create" is absent, ignoring case, so a key such as "The Sims 3
            ' Create a World" is skipped, as is the base game key itself.
            If InStr(SubKey, "Create", CompareMethod.Text) = 0 And Not String.Equals(SubKey, "The Sims 3", StringComparison.OrdinalIgnoreCase) Then
                packs.Add(New TS3Key(SubKey))
            End If
        Next
        TS3.Close()
        Return packs
    End Function
#End Region

#Region " Get Sims3InstallDir"

    Public Shared ReadOnly Property Sims3InstallDir As String
        Get
            Dim TS3 As RegistryKey
            TS3 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Sims\The Sims 3", False)
            Dim installdir As String
            installdir = CStr(TS3.GetValue("Install Dir"))
            TS3.Close()
            Return installdir
        End Get
    End Property

#End Region

End Class
#Region " PackTypeName "
Public Enum PackTypeName
    [Base]
    [EP]
    [SP]
End Enum
#End Region
