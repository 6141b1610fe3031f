Imports System.Reflection
Imports s3pi.Package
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

    ''' <summary>Form1 as the program opens it, with the save in dir selected.</summary>
    Public Shared Function OpenFormOn(dir As String) As Save_Cleaner.Form1
        Dim form As Save_Cleaner.Form1 = OpenForm()
        DirectCast(form.Controls("lstSave"), ListView).Items.Cast(Of Save_Cleaner.LstViewItem).Single(Function(i) i.SaveDir = dir).Selected = True
        Return form
    End Function

    ''' <summary>
    ''' Clicks the button and answers each modal box that it opens in turn: a message box with the
    ''' next answer, the folder dialog with Cancel, or with OK on the next answer's folder under $HOME.
    ''' Gives the message boxes' texts.
    ''' </summary>
    Public Shared Function Click(form As Form, button As String, ParamArray answers As Object()) As List(Of String)
        Dim texts As New List(Of String)
        Dim answered As Integer = 0
        Dim folderStep As Integer = 0
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim box As Form = Application.OpenForms.Cast(Of Form).LastOrDefault()
                If box Is form OrElse box Is Nothing OrElse answered = answers.Length Then Return
                If box.GetType().Name = "MessageBoxForm" Then
                    texts.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)))
                    box.DialogResult = CType(answers(answered), DialogResult)
                    answered += 1
                    Return
                End If
                Dim tree As TreeView = Descendants(box).OfType(Of TreeView).Single()
                If TypeOf answers(answered) Is DialogResult Then
                    Descendants(box).OfType(Of Button).Single(Function(b) b.Text = "Cancel").PerformClick()
                    answered += 1
                ElseIf folderStep = 0 Then
                    tree.SelectedNode = tree.Nodes(0).Nodes(0)
                    tree.SelectedNode.Expand()
                    folderStep = 1
                ElseIf folderStep = 1 Then
                    tree.SelectedNode = tree.SelectedNode.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = CStr(answers(answered)))
                    folderStep = 2
                Else
                    Descendants(box).OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                    answered += 1
                    folderStep = 0
                End If
            End Sub
        timer.Start()
        DirectCast(form.Controls(button), Button).PerformClick()
        timer.Dispose()
        Return texts
    End Function

    Private Shared Function Descendants(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(Descendants(c)))
    End Function

    ''' <summary>The resources of a package file, read back.</summary>
    Public Shared Function Resources(file As String) As IList(Of s3pi.Interfaces.IResourceIndexEntry)
        Return Package.OpenPackage(1, file, False).GetResourceList()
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
