' Lists every save folder whose name ends in .sims3, each with a thumbnail, and lets the user back
' up, shrink or strip the selected saves by rewriting their package files through s3pi. Form load
' fills lstSave with LstViewItem entries, and their SaveDir and Location drive every later action.
' Each button handler walks the selected items' folders and opens each .nhd or .package
' read-write. It then deletes or recompresses resource entries and saves and closes the file
' before moving to the next. Cleaning also prunes TravelDB.package against the home world, and
' Localize.mkString swaps shown strings for Chinese ones under a zh culture.
Imports s3pi.WrapperDealer
Imports s3pi.Package
Imports s3pi.Interfaces
Imports System.IO
Imports Sims3RegistryKey
Public Class Form1

    ''' <summary>
    ''' Builds one list entry per .sims3 folder under Saves. i counts the images this loop has added
    ''' to imgSave, so each entry's ImageIndex points at the thumbnail just added.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer = 0
        ' Designer captions go through Localize, so a caption is translated only when its text
        ' matches a dictionary key exactly.
        btnBackup.Text = Localize.mkString(btnBackup.Text)
        btnClean.Text = Localize.mkString(btnClean.Text)
        btnClearMemory.Text = Localize.mkString(btnClearMemory.Text)
        btnExit.Text = Localize.mkString(btnExit.Text)
        Me.Text = Localize.mkString(Me.Text)
        ' Only top-level folders under Saves are treated as saves, and their subfolders are not
        ' searched for more saves.
        For Each Dir As String In IO.Directory.GetDirectories(IO.Path.Combine(TS3CC.Sims3MyDocFolder, "Saves"), "*.sims3", IO.SearchOption.TopDirectoryOnly)
            Dim lstSave As New LstViewItem
            ' Setting SaveDir also replaces the item text with the save name, and the world name
            ' is appended to that text below.
            lstSave.SaveDir = Dir
            For Each Save As String In IO.Directory.GetFiles(Dir, "*.nhd", IO.SearchOption.TopDirectoryOnly)
                ' The third argument False opens the package without write access, so listing
                ' never changes a save.
                Dim savePackage As IPackage = Package.OpenPackage(1, Save, False)
                Dim TypeList As UInteger() = New UInteger() {&H6B6D837EUI}
                ' FindAll filters the index by resource type, and only the first match is decoded
                ' because of the Exit For below.
                Dim thumbnails As IList(Of IResourceIndexEntry) = savePackage.FindAll(Function(rie As IResourceIndexEntry) TypeList.Contains(rie.ResourceType))
                For Each rie As IResourceIndexEntry In thumbnails
                    Dim img As Image = Bitmap.FromStream(WrapperDealer.GetResource(1, savePackage, rie).Stream)
                    imgSave.Images.Add(img)
                    lstSave.ImageIndex = i
                    ' Location reads the first .dat file under the save folder on every access, so
                    ' this line performs a file read.
                    lstSave.Text += Localize.mkString("World Name: ") + lstSave.Location
                    Me.lstSave.Items.Add(lstSave)
                    i += 1

                    Exit For
                Next
                Package.ClosePackage(1, savePackage)
                ' A save holds one .nhd for each world it has visited; it is listed once, with the
                ' first thumbnail found.
                If lstSave.ListView IsNot Nothing Then Exit For
            Next

        Next

    End Sub

    Private Sub bgwClean_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwClean.DoWork

    End Sub

    ''' <summary>
    ''' For each selected save, the folder is measured, every .nhd is recompressed and trimmed, and
    ''' every .package is recompressed. If the save holds more than one world, the other worlds and
    ''' TravelDB are pruned before the size change is reported. Files are saved one at a time, so an
    ''' exception leaves the files already processed rewritten.
    ''' </summary>
    Private Sub btnClean_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClean.Click
        Try
            Dim OldSize As Double
            Dim NewSize As Double
            For Each saveItem As LstViewItem In lstSave.SelectedItems
                Dim OldBytes As Long = 0
                ' OldBytes sums every file under the save folder, subfolders included, before
                ' anything is rewritten.
                For Each file As String In IO.Directory.GetFiles(saveItem.SaveDir, "*.*", IO.SearchOption.AllDirectories)
                    OldBytes += My.Computer.FileSystem.GetFileInfo(file).Length
                Next
                For Each Save As String In IO.Directory.GetFiles(saveItem.SaveDir, "*.nhd", IO.SearchOption.AllDirectories)

                    ' True opens the package read-write, so SavePackage can write the changes back
                    ' to the same file.
                    Dim SaveP As IPackage = Package.OpenPackage(1, Save, True)
                    For Each ree As IResourceIndexEntry In SaveP.GetResourceList
                        ' Entries with Compressed 0 are given &HFFFF, so SavePackage writes them
                        ' back in compressed form.
                        If ree.Compressed = 0 Then
                            ree.Compressed = &HFFFFUS
                        End If
                        ' Resources of types &H580A2CE and &H580A2CD are removed from every .nhd,
                        ' home world or not.
                        If ree.ResourceType = &H580A2CEUL Or ree.ResourceType = &H580A2CDUL Then
                            SaveP.DeleteResource(ree)
                        End If
                    Next
                    SaveP.SavePackage()
                    Package.ClosePackage(1, SaveP)
                Next

                ' Other .package files, TravelDB.package among them, are only recompressed in this
                ' pass, and nothing is deleted from them.
                For Each packagefile As String In IO.Directory.GetFiles(saveItem.SaveDir, "*.package", IO.SearchOption.AllDirectories)

                    Dim SaveP As IPackage = Package.OpenPackage(1, packagefile, True)
                    For Each ree As IResourceIndexEntry In SaveP.GetResourceList
                        If ree.Compressed = 0 Then
                            ree.Compressed = &HFFFFUS
                        End If

                    Next
                    SaveP.SavePackage()
                    Package.ClosePackage(1, SaveP)

                Next


                ' With a single .nhd there is no other world file or travel entry to compare, so
                ' the save goes straight to measuring.
                If IO.Directory.GetFiles(saveItem.SaveDir, "*.nhd", IO.SearchOption.AllDirectories).Count > 1 Then
                    For Each World As String In IO.Directory.GetFiles(saveItem.SaveDir, "*.nhd", IO.SearchOption.AllDirectories)
                        ' A world file counts as the home world when its name contains the save's
                        ' Location. Every other .nhd loses its type &HB2D882 resources whose
                        ' Memsize is 174904.
                        If IO.Path.GetFileNameWithoutExtension(World).Contains(saveItem.Location) = False Then
                            Dim WorldP As IPackage = Package.OpenPackage(1, World, True)
                            For Each ree As IResourceIndexEntry In WorldP.GetResourceList
                                If ree.ResourceType = &HB2D882UL Then
                                    If ree.Memsize = 174904 Then
                                        WorldP.DeleteResource(ree)
                                    End If

                                End If
                            Next
                            WorldP.SavePackage()
                            Package.ClosePackage(1, WorldP)

                        End If
                    Next
                    ' travelArray collects the TravelDB entries that pass the same type and
                    ' Memsize test. DeleteSizeArray keeps the first Filesize seen, and later
                    ' entries with a repeated Filesize go into DeleteArray.
                    Dim travelArray As New List(Of IResourceIndexEntry)
                    Dim DeleteArray As New List(Of IResourceIndexEntry)
                    Dim DeleteSizeArray As New List(Of ULong)
                    Dim travelDB As IPackage = Package.OpenPackage(1, IO.Path.Combine(saveItem.SaveDir, "TravelDB.package"), True)
                    For Each ree As IResourceIndexEntry In travelDB.GetResourceList
                        If ree.ResourceType = &HB2D882UL Then
                            If ree.Memsize = 174904 Then
                                travelArray.Add(ree)
                                If Not DeleteSizeArray.Contains(ree.Filesize) Then
                                    DeleteSizeArray.Add(ree.Filesize)
                                Else
                                    DeleteArray.Add(ree)

                                End If

                            End If

                        End If
                    Next
                    ' A collected TravelDB entry is deleted when any resource in the home world's
                    ' .nhd has the same Filesize. For example, a travel entry with Filesize 5000
                    ' goes if the home world holds any resource with Filesize 5000.
                    For Each World As String In IO.Directory.GetFiles(saveItem.SaveDir, "*.nhd", IO.SearchOption.AllDirectories)
                        If IO.Path.GetFileNameWithoutExtension(World).Contains(saveItem.Location) Then
                            ' The home world is opened read-write but only read here, and it is
                            ' closed without SavePackage, so it is not rewritten.
                            Dim Worldp As IPackage = Package.OpenPackage(1, World, True)
                            For Each ree As IResourceIndexEntry In Worldp.GetResourceList
                                For Each TravelD As IResourceIndexEntry In travelArray
                                    If TravelD.Filesize = ree.Filesize Then
                                        travelDB.DeleteResource(TravelD)
                                    End If
                                Next

                            Next
                            Package.ClosePackage(1, Worldp)
                        End If
                    Next
                    ' TravelDB is saved once, after every home-world file has been compared
                    ' against it.
                    travelDB.SavePackage()
                    Package.ClosePackage(1, travelDB)

                End If
                Dim NewBytes As Long = 0
                ' NewBytes remeasures the same folder after all rewrites, so the report covers
                ' every file in the save and not only the changed ones.
                For Each file As String In IO.Directory.GetFiles(saveItem.SaveDir, "*.*", IO.SearchOption.AllDirectories)
                    NewBytes += My.Computer.FileSystem.GetFileInfo(file).Length
                Next

                ' Converts bytes to MB, so 52,428,800 bytes gives 50.00.
                OldSize = OldBytes / 1024 / 1024
                NewSize = NewBytes / 1024 / 1024

                ' FormatPercent multiplies by 100, so a save cut from 100.00 MB to 75.00 MB shows
                ' 25.00%.
                MessageBox.Show(Localize.mkString("Save clean has been compelted!") + vbNewLine + Localize.mkString("I have shrinked your save from  ") + Format(OldSize, "0.00") + Localize.mkString(" MB to  ") + Format(NewSize, "0.00") + " MB." + vbNewLine + Localize.mkString("The percentage is  ") + FormatPercent((OldSize - NewSize) / OldSize, 2), Localize.mkString("Congratuations!"))
            Next
        Catch ex As Exception
            ' Any exception stops the remaining work, and the user is told that the save may be
            ' only partly cleaned.
            MessageBox.Show(Localize.mkString("Save clean has stopped, and the save may be only partly cleaned: ") + ex.Message, Localize.mkString("Attention"))
        End Try
    End Sub

    ''' <summary>
    ''' After a Yes, every resource whose Memsize is 174904 is deleted from each .nhd and .package
    ''' of the selected saves, whatever its type. This is unlike the type-restricted deletions in
    ''' btnClean_Click.
    ''' </summary>
    Private Sub btnClearMemory_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearMemory.Click
        ' A No answer leaves all files untouched and shows nothing further.
        If MessageBox.Show(Localize.mkString("Before clear all memories, make sure you have disable memory in the game."), Localize.mkString("Attention"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
            For Each Save As LstViewItem In Me.lstSave.SelectedItems
                For Each nhdfile As String In IO.Directory.GetFiles(Save.SaveDir, "*.nhd", IO.SearchOption.AllDirectories)

                    Dim SaveP As IPackage = Package.OpenPackage(1, nhdfile, True)
                    For Each ree As IResourceIndexEntry In SaveP.GetResourceList
                        If ree.Memsize = 174904 Then
                            SaveP.DeleteResource(ree)
                        End If

                    Next
                    SaveP.SavePackage()
                    Package.ClosePackage(1, SaveP)

                Next

                ' The .package pass applies the same size test, so TravelDB.package entries of
                ' that size are deleted as well.
                For Each packagefile As String In IO.Directory.GetFiles(Save.SaveDir, "*.package", IO.SearchOption.AllDirectories)

                    Dim SaveP2 As IPackage = Package.OpenPackage(1, packagefile, True)
                    For Each ree2 As IResourceIndexEntry In SaveP2.GetResourceList
                        If ree2.Memsize = 174904 Then
                            SaveP2.DeleteResource(ree2)
                        End If
                    Next
                    SaveP2.SavePackage()
                    Package.ClosePackage(1, SaveP2)
                Next
            Next

            MessageBox.Show(Localize.mkString("All memory has been deleted!"))
        End If
    End Sub

    Private Sub btnBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackup.Click
        ' CopyDirectory copies the contents of each save folder, not the folder itself, into the
        ' chosen path with overwrite on. If several saves are selected, they land in the same
        ' folder, and files with the same relative path replace each other.
        Dim FolderDialog As New FolderBrowserDialog With {.ShowNewFolderButton = True, .Description = Localize.mkString("Please choose the folder to which you want to put your save. Please note that this is an auto-overwrite function")}
        If FolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            For Each item As LstViewItem In Me.lstSave.SelectedItems
                My.Computer.FileSystem.CopyDirectory(item.SaveDir, FolderDialog.SelectedPath, True)
            Next
            MessageBox.Show(Localize.mkString("Save has been backup!"))
        End If
    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click
        ' Disposing the form closes its window.
        Me.Dispose()
    End Sub
End Class

''' <summary>
''' Maps English UI strings to Chinese when the current culture name contains zh.
''' </summary>
Public Class Localize
    ''' <summary>
    ''' The keys are the exact English strings that callers and designer captions pass in, trailing
    ''' spaces included.
    ''' </summary>
    Private Shared Chinese As New Dictionary(Of String, String) From {
{"World Name: ", "世界名称： "}, _
{"Save Name: ", "存档名称: "}, _
{"Save clean has been compelted!", "存档清理完成！"}, _
{"Save clean has stopped, and the save may be only partly cleaned: ", "存档清理已中断，存档可能只清理了一部分："}, _
{"I have shrinked your save from  ", "我将您的存档从"}, _
{" MB to  ", "MB 缩水到"}, _
{"The percentage is  ", "百分比为："}, _
{"Congratuations!", "恭喜！"}, _
{"Before clear all memories, make sure you have disable memory in the game.", "再您清理存档之前，请确认您已经关闭记忆，否则后果自负"}, _
{"Attention", "请注意"}, _
{"All memory has been deleted!", "所有的记忆清理完毕！"}, _
{"Please choose the folder to which you want to put your save. Please note that this is an auto-overwrite function", "请选择备份存档的目标文件夹.请注意，这是一个自动覆盖的程序，所以确保这个文件夹之前无备份过存档！"}, _
{"Save has been backup!", "存档备份完成！"}, _
{"Clean", "一键清理"}, _
{"Clear Memory", "清理记忆"}, _
{"Backup Save", "备份存档"}, _
{"Exit", "退出"}, _
{"Save Cleaner V2 By Pelvetra", "存档清理V2    by Pelvetra"}}

    ''' <summary>
    ''' Returns the Chinese text only when TS3CC.CultureName contains "zh" and strName is a key, and
    ''' otherwise returns strName unchanged. For example, "Exit" gives "退出" under a zh culture and
    ''' "Exit" elsewhere.
    ''' </summary>
    Public Shared Function mkString(strName As String) As String
        If TS3CC.CultureName.Contains("zh") AndAlso Chinese.Keys.Contains(strName) Then
            Return Chinese(strName)
        End If
        Return strName
    End Function

End Class
