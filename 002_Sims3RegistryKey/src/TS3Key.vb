''' <summary>
''' One installed pack: the name of its sub key under HKLM\SOFTWARE\Sims.
''' </summary>
Public Class TS3Key
    Public ReadOnly Property Name As String

    Public Sub New(name As String)
        Me.Name = name
    End Sub
End Class
