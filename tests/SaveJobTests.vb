Imports Save_Cleaner

Public Class SaveJobTests
    Const Thumbnail As UInteger = &H6B6D837EUI
    Const Memory As UInteger = &HB2D882UI
    ''' <summary>
    ''' All zeros, the same length as VisitedMemory, so the two memory payloads differ only in
    ''' content. Any difference in stored size checked below comes from how each one compresses, not
    ''' from its length.
    ''' </summary>
    Private Shared ReadOnly HomeMemory As Byte() = New Byte(174903) {}
    Private Shared ReadOnly VisitedMemory As Byte() = Enumerable.Range(0, 174904).Select(Function(i) CByte(i Mod 7)).ToArray()

    ''' <summary>
    ''' Reads the file back through the package stub and gives the types of the entries in index
    ''' order. Deleted entries are not written on save, so this is the order of the survivors.
    ''' </summary>
    Private Shared Function Types(file As String) As UInteger()
        Return SaveFolders.Resources(file).Select(Function(r) r.ResourceType).ToArray()
    End Function

    ''' <summary>
    ''' Sums every file under dir, subfolders included, in mebibytes; one resource of 1048576 bytes
    ''' adds 1.0.
    ''' </summary>
    Private Shared Function FolderMB(dir As String) As Double
        Return Directory.GetFiles(dir, "*", SearchOption.AllDirectories).Sum(Function(f) New FileInfo(f).Length) / 1024 / 1024
    End Function

    <Fact>
    Public Sub CleanCompressesTheSaveAndDropsTheUnneededTypes()
        Using saves As New SaveFolders
            Dim save As String = saves.Add("Sunset Valley")
            Dim nhd As String = Path.Combine(save, "Sunset Valley_0x1.nhd")
            ' The 1 MiB run of zeros is most of the folder's size. Of the two 10000-byte types,
            ' the one the clean must drop here is kept in Sims.package below, so what is dropped
            ' depends on the file as well as the type.
            SaveFolders.WritePackage(nhd, (Thumbnail, SaveFolders.Png(Color.Red)), (&H580A2CEUI, New Byte(9999) {}), (&H580A2CDUI, New Byte(9999) {}), (&H1UI, New Byte(1048575) {}))
            Dim package As String = Path.Combine(save, "Sims.package")
            SaveFolders.WritePackage(package, (&H580A2CEUI, New Byte(9999) {}))
            Dim otherNhd As String = Path.Combine(saves.Add("Twinbrook"), "Twinbrook_0x1.nhd")
            SaveFolders.WritePackage(otherNhd, (Thumbnail, SaveFolders.Png(Color.Blue)), (&H580A2CEUI, New Byte(9999) {}))
            ' Taken before the clean, so the other save's file can be checked byte for byte
            ' afterwards.
            Dim otherBytes As Byte() = File.ReadAllBytes(otherNhd)
            Dim before As Double = FolderMB(save)
            Dim texts As List(Of String)
            Using form As Form1 = SaveFolders.OpenFormOn(save)
                texts = SaveFolders.Click(form, "btnClean", DialogResult.OK)
            End Using
            Dim after As Double = FolderMB(save)

            Assert.Equal({Thumbnail, &H1UI}, Types(nhd))
            Assert.Equal({&H580A2CEUI}, Types(package))
            ' Every entry that survives, in both files, must come back flagged &HFFFF, compressed.
            Assert.All(SaveFolders.Resources(nhd).Concat(SaveFolders.Resources(package)), Sub(r) Assert.Equal(&HFFFFUS, r.Compressed))
            ' Before is roughly 1048576 + 30000 + 10000 bytes plus headers and Meta.dat, about
            ' 1.04 MB, so after must fall below about 0.104 MB. Only compressing the zeros gets it
            ' there.
            Assert.True(after < before / 10)
            ' The program's wording, spelling and double spaces are matched as they stand. The
            ' figures use the same two-decimal format and FormatPercent as the message, so the
            ' current culture shapes both sides alike.
            Assert.Equal({"Save clean has been compelted!" & vbNewLine & "I have shrinked your save from  " & before.ToString("0.00") & " MB to  " & after.ToString("0.00") & " MB." & vbNewLine & "The percentage is  " & FormatPercent((before - after) / before, 2)}, texts)
            Assert.Equal(otherBytes, File.ReadAllBytes(otherNhd))
        End Using
    End Sub

    <Fact>
    Public Sub CleanDropsTheVisitedWorldsMemoriesAndTheirTravelCopies()
        Using saves As New SaveFolders
            Dim save As String = saves.Add("Sunset Valley")
            Dim home As String = Path.Combine(save, "Sunset Valley_0x1.nhd")
            SaveFolders.WritePackage(home, (Thumbnail, SaveFolders.Png(Color.Red)), (Memory, HomeMemory))
            Dim visited As String = Path.Combine(save, "Twinbrook_0x2.nhd")
            SaveFolders.WritePackage(visited, (Memory, VisitedMemory), (&H1UI, New Byte(999) {}))
            Dim travel As String = Path.Combine(save, "TravelDB.package")
            ' The travel file holds a copy of each memory and a type &H1 entry carrying the home
            ' memory's bytes, which must survive because it is not of the Memory type.
            SaveFolders.WritePackage(travel, (Memory, HomeMemory), (Memory, VisitedMemory), (&H1UI, HomeMemory))
            Using form As Form1 = SaveFolders.OpenFormOn(save)
                SaveFolders.Click(form, "btnClean", DialogResult.OK)
            End Using

            Assert.Equal({Thumbnail, Memory}, Types(home))
            Assert.Equal({&H1UI}, Types(visited))
            Assert.Equal({Memory, &H1UI}, Types(travel))
            ' Two stored memory entries are compared only by their stored sizes, which relies on
            ' the two payloads not compressing to the same size.
            Assert.NotEqual(SaveFolders.Resources(home)(1).Filesize, SaveFolders.Resources(travel)(0).Filesize)

            ' Cleaning again without TravelDB.package must end in exactly one message, the one for
            ' a partial clean, rather than a thrown exception.
            File.Delete(travel)
            Using form As Form1 = SaveFolders.OpenFormOn(save)
                Assert.StartsWith("Save clean has stopped, and the save may be only partly cleaned: ", Assert.Single(SaveFolders.Click(form, "btnClean", DialogResult.OK)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ClearMemoryDeletesEveryMemoryAfterYesAndNothingAfterNo()
        Using saves As New SaveFolders
            Dim save As String = saves.Add("Sunset Valley")
            Dim nhd As String = Path.Combine(save, "Sunset Valley_0x1.nhd")
            ' The type &H1 entry carries the memory payload but not the Memory type. It is
            ' expected to go after Yes, while the &H2 entry stays, so Clear Memory does not pick
            ' memories by the Memory type alone.
            SaveFolders.WritePackage(nhd, (Thumbnail, SaveFolders.Png(Color.Red)), (&H1UI, HomeMemory), (&H2UI, New Byte(99) {}))
            Dim package As String = Path.Combine(save, "TravelDB.package")
            SaveFolders.WritePackage(package, (Memory, VisitedMemory), (&H3UI, New Byte(99) {}))
            Dim otherNhd As String = Path.Combine(saves.Add("Twinbrook"), "Twinbrook_0x1.nhd")
            SaveFolders.WritePackage(otherNhd, (Thumbnail, SaveFolders.Png(Color.Blue)), (Memory, HomeMemory))
            Dim files As String() = {nhd, package, otherNhd}
            Dim bytes As Byte()() = files.Select(AddressOf File.ReadAllBytes).ToArray()
            Dim question As String = "Before clear all memories, make sure you have disable memory in the game."
            Using form As Form1 = SaveFolders.OpenFormOn(save)
                ' Answering No to the one question must leave all three files, the other save's
                ' included, exactly as they were.
                Assert.Equal({question}, SaveFolders.Click(form, "btnClearMemory", DialogResult.No))
                Assert.Equal(bytes, files.Select(AddressOf File.ReadAllBytes))
                ' The answers go to the boxes in turn: Yes to the question, then OK to the message
                ' that follows it.
                Assert.Equal({question, "All memory has been deleted!"}, SaveFolders.Click(form, "btnClearMemory", DialogResult.Yes, DialogResult.OK))
            End Using

            Assert.Equal({Thumbnail, &H2UI}, Types(nhd))
            Assert.Equal({&H3UI}, Types(package))
            Assert.Equal(bytes(2), File.ReadAllBytes(otherNhd))
        End Using
    End Sub

    <Fact>
    Public Sub BackupCopiesTheSaveIntoTheChosenFolderAndNothingAfterCancel()
        Using saves As New SaveFolders
            Dim save As String = saves.Add("Sunset Valley")
            SaveFolders.WritePackage(Path.Combine(save, "Sunset Valley_0x1.nhd"), (Thumbnail, SaveFolders.Png(Color.Red)))
            Directory.CreateDirectory(Path.Combine(save, "Thumbnails"))
            File.WriteAllText(Path.Combine(save, "Thumbnails", "a.txt"), "in the save")
            ' Made under the Personal folder because Click picks the dialog's folder by name among
            ' the children of the tree's first node below its root.
            Dim target As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "Backup " & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(target)
            ' An older Meta.dat is already in the target. The copy check below compares every save
            ' file, Meta.dat included, so the backup must overwrite it.
            File.WriteAllText(Path.Combine(target, "Meta.dat"), "older backup")
            Try
                Using form As Form1 = SaveFolders.OpenFormOn(save)
                    ' After Cancel, no message box may appear and the target must still hold only
                    ' the older file.
                    Assert.Empty(SaveFolders.Click(form, "btnBackup", DialogResult.Cancel))
                    Assert.Equal({Path.Combine(target, "Meta.dat")}, Directory.GetFileSystemEntries(target))
                    ' The first answer is the folder's name, which Click selects in the folder
                    ' dialog before pressing OK. The second answers the message box.
                    Assert.Equal({"Save has been backup!"}, SaveFolders.Click(form, "btnBackup", Path.GetFileName(target), DialogResult.OK))
                End Using
                Dim copied As String() = Directory.GetFiles(save, "*", SearchOption.AllDirectories)
                ' Meta.dat, the .nhd file and Thumbnails\a.txt, so the subfolder must be copied
                ' too.
                Assert.Equal(3, copied.Length)
                For Each file As String In copied
                    ' Maps each path in the save to the same relative path under the target.
                    Assert.Equal(IO.File.ReadAllBytes(file), IO.File.ReadAllBytes(file.Replace(save, target)))
                Next
            Finally
                Directory.Delete(target, True)
            End Try
        End Using
    End Sub
End Class
