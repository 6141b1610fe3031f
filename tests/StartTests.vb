Imports System.Globalization
Imports Save_Cleaner

Public Class StartTests
    <Fact>
    Public Sub ListsEachSaveWithItsThumbnailAndNames()
        Using saves As New SaveFolders
            Dim red As String = saves.Add("Sunset Valley")
            ' The thumbnail is not the first entry, so the list must find it by its type rather
            ' than by its position. The world name is expected to come from Meta.dat, not from the
            ' .nhd file names.
            SaveFolders.WritePackage(Path.Combine(red, "Sunset Valley_0x1.nhd"), (&H12345678UI, New Byte(99) {}), (&H6B6D837EUI, SaveFolders.Png(Color.Red)))
            SaveFolders.WritePackage(Path.Combine(red, "Twinbrook_0x2.nhd"), (&H6B6D837EUI, SaveFolders.Png(Color.Red)))
            Dim blue As String = saves.Add("Twinbrook")
            SaveFolders.WritePackage(Path.Combine(blue, "Twinbrook_0x1.nhd"), (&H6B6D837EUI, SaveFolders.Png(Color.Blue)))
            Using form As Form1 = SaveFolders.OpenForm()
                Dim list As ListView = DirectCast(form.Controls("lstSave"), ListView)
                For Each expected In {(red, "Sunset Valley", Color.Red), (blue, "Twinbrook", Color.Blue)}
                    Dim item As LstViewItem = list.Items.Cast(Of LstViewItem).Single(Function(i) i.SaveDir = expected.Item1)
                    ' The save name is the folder's name without its .sims3 extension.
                    Assert.Equal("Save Name: " & Path.GetFileNameWithoutExtension(expected.Item1) & vbNewLine & "World Name: " & expected.Item2, item.Text)
                    Dim image As Bitmap = DirectCast(list.LargeImageList.Images(item.ImageIndex), Bitmap)
                    ' The PNG is 8 by 8 but is read at pixel 100,100, so the list's image must be
                    ' larger than the source. Because the image is one colour, any pixel of it
                    ' should match.
                    Assert.Equal(expected.Item3.ToArgb(), image.GetPixel(100, 100).ToArgb())
                Next
            End Using
        End Using
    End Sub

    <Theory>
    <InlineData("zh-CN", "一键清理", "清理记忆", "备份存档", "退出", "存档清理V2    by Pelvetra")>
    <InlineData("en-US", "Clean", "Clear Memory", "Backup Save", "Exit", "Save Cleaner V2 By Pelvetra")>
    Public Sub ShowsTheTextsOfTheUsersLanguage(culture As String, clean As String, clearMemory As String, backup As String, exitText As String, title As String)
        Dim before As CultureInfo = CultureInfo.CurrentUICulture
        ' Set before the form is built so that the form takes its texts from this culture. It is
        ' restored in Finally because tests run one at a time and share the thread's culture.
        CultureInfo.CurrentUICulture = New CultureInfo(culture)
        Try
            Using form As Form1 = SaveFolders.OpenForm()
                Assert.Equal({clean, clearMemory, backup, exitText, title},
                             {form.Controls("btnClean").Text, form.Controls("btnClearMemory").Text, form.Controls("btnBackup").Text, form.Controls("btnExit").Text, form.Text})
            End Using
        Finally
            CultureInfo.CurrentUICulture = before
        End Try
    End Sub

    <Fact>
    Public Sub ExitDisposesTheForm()
        ' No Using block, because the Exit button itself is expected to dispose the form.
        Dim form As Form1 = SaveFolders.OpenForm()
        DirectCast(form.Controls("btnExit"), Button).PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
