' Stand-in for s3pi's Package, the game's package library, which no registry serves. It reads
' and writes package files in the DBPF 2.0 layout itself; compressed data is raw deflate here,
' in place of the game's own compression.
Imports System.IO
Imports System.IO.Compression
Imports s3pi.Interfaces

Namespace Package
    Public Class Package
        Implements IPackage

        Private ReadOnly path As String
        Private ReadOnly readWrite As Boolean
        Private ReadOnly entries As New List(Of Entry)

        ''' <summary>Reads the whole file and lets go of it.</summary>
        Public Shared Function OpenPackage(APIversion As Integer, PackagePath As String, ReadWrite As Boolean) As IPackage
            Return New Package(PackagePath, ReadWrite)
        End Function

        Public Shared Sub ClosePackage(APIversion As Integer, pkg As IPackage)
            ' In this stub, closing only empties the entry list, so the same package object then
            ' finds no resources. In s3pi, closing a package also releases the file stream that
            ' the open package keeps on its file.
            DirectCast(pkg, Package).entries.Clear()
        End Sub

        Private Sub New(path As String, readWrite As Boolean)
            Me.path = path
            Me.readWrite = readWrite
            Dim data As Byte() = File.ReadAllBytes(path)
            Dim r As New BinaryReader(New MemoryStream(data))
            r.BaseStream.Position = BitConverter.ToUInt32(data, 64)
            ' Flag bits 0 to 2: every entry has the same Type, Group or InstanceHigh, given once here.
            Dim flags As UInteger = r.ReadUInt32()
            Dim same(2) As UInteger
            For k As Integer = 0 To 2
                If (flags And (1UI << k)) <> 0 Then same(k) = r.ReadUInt32()
            Next
            For n As Integer = 1 To CInt(BitConverter.ToUInt32(data, 36))
                Dim e As New Entry With {.Tgi = New UInteger(3) {}}
                For k As Integer = 0 To 3
                    e.Tgi(k) = If(k < 3 AndAlso (flags And (1UI << k)) <> 0, same(k), r.ReadUInt32())
                Next
                Dim offset As Integer = CInt(r.ReadUInt32())
                e.Data = New Byte(CInt(r.ReadUInt32() And &H7FFFFFFFUI) - 1) {}
                Array.Copy(data, offset, e.Data, 0, e.Data.Length)
                e.Memsize = r.ReadUInt32()
                e.Compressed = r.ReadUInt16()
                e.StoredCompressed = e.Compressed = &HFFFFUS
                r.ReadUInt16()
                entries.Add(e)
            Next
        End Sub

        Public Function FindAll(match As Predicate(Of IResourceIndexEntry)) As IList(Of IResourceIndexEntry) Implements IPackage.FindAll
            Return New List(Of IResourceIndexEntry)(entries.Where(Function(x) Not x.Deleted AndAlso match(x)))
        End Function

        Public Function GetResourceList() As IList(Of IResourceIndexEntry) Implements IPackage.GetResourceList
            Return FindAll(Function(x) True)
        End Function

        Public Sub DeleteResource(rie As IResourceIndexEntry) Implements IPackage.DeleteResource
            DirectCast(rie, Entry).Deleted = True
        End Sub

        ''' <summary>Writes the file anew: header, the data of each entry not deleted, then the index.</summary>
        Public Sub SavePackage() Implements IPackage.SavePackage
            If Not readWrite Then Throw New InvalidOperationException("The package was opened read-only.")
            Dim live As List(Of Entry) = entries.FindAll(Function(x) Not x.Deleted)
            Using w As New BinaryWriter(File.Create(path))
                w.Write(New Byte(95) {})
                For Each e As Entry In live
                    If e.Compressed = &HFFFFUS AndAlso Not e.StoredCompressed Then
                        Dim packed As New MemoryStream
                        Using d As New DeflateStream(packed, CompressionMode.Compress)
                            d.Write(e.Data, 0, e.Data.Length)
                        End Using
                        e.Data = packed.ToArray()
                        e.StoredCompressed = True
                    End If
                    w.Write(e.Data)
                Next
                Dim index As UInteger = CUInt(w.BaseStream.Position)
                Dim offset As UInteger = 96
                w.Write(0UI)
                For Each e As Entry In live
                    For Each v As UInteger In e.Tgi
                        w.Write(v)
                    Next
                    w.Write(offset)
                    w.Write(e.Filesize Or &H80000000UI)
                    w.Write(e.Memsize)
                    w.Write(e.Compressed)
                    w.Write(1US)
                    offset += e.Filesize
                Next
                ' Header words after "DBPF": version 2.0, entry count, index size, index version 3, index position.
                Dim header(22) As UInteger
                header(0) = 2
                header(8) = CUInt(live.Count)
                header(10) = CUInt(w.BaseStream.Position) - index
                header(14) = 3
                header(15) = index
                w.Seek(0, SeekOrigin.Begin)
                w.Write("DBPF".ToCharArray())
                For Each v As UInteger In header
                    w.Write(v)
                Next
            End Using
        End Sub
    End Class

    ''' <summary>One resource: its index entry, and its data as it stands in the file.</summary>
    Friend Class Entry
        Implements IResourceIndexEntry, IResource

        Friend Tgi As UInteger()
        Friend Data As Byte()
        Friend StoredCompressed As Boolean
        Friend Deleted As Boolean

        Public ReadOnly Property ResourceType As UInteger Implements IResourceIndexEntry.ResourceType
            Get
                Return Tgi(0)
            End Get
        End Property

        Public Property Memsize As UInteger Implements IResourceIndexEntry.Memsize

        Public Property Compressed As UShort Implements IResourceIndexEntry.Compressed

        Public ReadOnly Property Filesize As UInteger Implements IResourceIndexEntry.Filesize
            Get
                Return CUInt(Data.Length)
            End Get
        End Property

        ''' <summary>The data, inflated when stored compressed.</summary>
        Public ReadOnly Property Stream As Stream Implements IResource.Stream
            Get
                If Not StoredCompressed Then Return New MemoryStream(Data)
                Dim inflated As New MemoryStream
                Using d As New DeflateStream(New MemoryStream(Data), CompressionMode.Decompress)
                    d.CopyTo(inflated)
                End Using
                inflated.Position = 0
                Return inflated
            End Get
        End Property
    End Class
End Namespace
