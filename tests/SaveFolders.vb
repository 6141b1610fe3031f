Imports Sims3RegistryKey

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Save folders that a test makes under the game's Saves folder, removed when it ends, and the
''' package files and main window that the tests use.
''' </summary>
Public Class SaveFolders
    Implements IDisposable

    Public Shared ReadOnly SavesFolder As String = Path.Combine(TS3CC.Sims3MyDocFolder, "Saves")
    Private ReadOnly made As New List(Of String)

    ''' <summary>A new folder ending in .sims3 whose .dat file names the home world.</summary>
    Public Function Add(world As String) As String
        Dim dir As String = Path.Combine(SavesFolder, Guid.NewGuid().ToString("N") & ".sims3")
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "Meta.dat"), world & "_0x0000000000000001")
        made.Add(dir)
        Return dir
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each dir As String In made
            Directory.Delete(dir, True)
        Next
    End Sub

    ''' <summary>Form1 as the program opens it, over the Saves folder.</summary>
    Public Shared Function OpenForm() As Save_Cleaner.Form1
        Directory.CreateDirectory(SavesFolder)
        Dim form As New Save_Cleaner.Form1
        form.Show()
        Return form
    End Function

    ''' <summary>Writes a package file in the DBPF 2.0 layout, each resource stored as it is.</summary>
    Public Shared Sub WritePackage(file As String, ParamArray resources As (Type As UInteger, Data As Byte())())
        Using w As New BinaryWriter(IO.File.Create(file))
            w.Write(New Byte(95) {})
            For Each r In resources
                w.Write(r.Data)
            Next
            Dim index As UInteger = CUInt(w.BaseStream.Position)
            Dim offset As UInteger = 96
            w.Write(0UI)
            For i As Integer = 0 To resources.Length - 1
                Dim size As UInteger = CUInt(resources(i).Data.Length)
                For Each v As UInteger In {resources(i).Type, 0UI, 0UI, CUInt(i), offset, size Or &H80000000UI, size}
                    w.Write(v)
                Next
                w.Write(0US)
                w.Write(1US)
                offset += size
            Next
            For Each field In {(4, 2UI), (36, CUInt(resources.Length)), (44, CUInt(w.BaseStream.Position) - index), (60, 3UI), (64, index)}
                w.Seek(field.Item1, SeekOrigin.Begin)
                w.Write(field.Item2)
            Next
            w.Seek(0, SeekOrigin.Begin)
            w.Write("DBPF".ToCharArray())
        End Using
    End Sub

    ''' <summary>A small PNG of one colour.</summary>
    Public Shared Function Png(colour As Color) As Byte()
        Using bmp As New Bitmap(8, 8), stream As New MemoryStream
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(colour)
            End Using
            bmp.Save(stream, Imaging.ImageFormat.Png)
            Return stream.ToArray()
        End Using
    End Function
End Class
