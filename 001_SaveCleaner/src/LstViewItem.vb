''' <summary>
''' A list entry that carries a save folder path. Setting SaveDir stores the path and replaces the
''' item text with the localized "Save Name: " label, followed by the folder's last path segment
''' with ".sims3" removed. Location is computed on every read as the text of the first .dat file
''' found under the folder, up to its first underscore, or an empty string when no .dat file exists.
''' </summary>
Public Class LstViewItem
    Inherits ListViewItem
    Private m_SaveDir As String


    Public Property SaveDir As String
        Get
            Return m_SaveDir
        End Get
        Set(value As String)

            m_SaveDir = value

            Dim saveFolder As New IO.DirectoryInfo(value)

            Dim saveName As String = saveFolder.ToString.Split(IO.Path.DirectorySeparatorChar)(saveFolder.ToString.Split(IO.Path.DirectorySeparatorChar).Count - 1).Replace(".sims3", "")

            Me.Text = Localize.mkString("Save Name: ") + saveName + vbNewLine
        End Set

    End Property
    Public ReadOnly Property Location As String
        Get
            Dim origin As String = ""
            For Each Datfile As String In IO.Directory.GetFiles(Me.SaveDir, "*.dat", IO.SearchOption.AllDirectories)
                Dim fullName As String = My.Computer.FileSystem.ReadAllText(Datfile)

                origin = fullName.Split("_"c)(0)
                Exit For
            Next

            Return origin
        End Get
    End Property
End Class
