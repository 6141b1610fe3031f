' Stand-in for the interfaces of the game's package library s3pi, with only the members that
' Save Cleaner calls.
Namespace Interfaces
    Public Interface IPackage
        ''' <summary>The entries not deleted that match.</summary>
        Function FindAll(match As Predicate(Of IResourceIndexEntry)) As IList(Of IResourceIndexEntry)
        ''' <summary>A new list of the entries not deleted, so that callers can delete as they go.</summary>
        Function GetResourceList() As IList(Of IResourceIndexEntry)
        Sub DeleteResource(rie As IResourceIndexEntry)
        Sub SavePackage()
    End Interface

    Public Interface IResourceIndexEntry
        ReadOnly Property ResourceType As UInteger
        ReadOnly Property Memsize As UInteger
        ''' <summary>The size of the data in the file.</summary>
        ReadOnly Property Filesize As UInteger
        ''' <summary>&amp;H0000: stored as it is; &amp;HFFFF: compressed.</summary>
        Property Compressed As UShort
    End Interface

    Public Interface IResource
        ReadOnly Property Stream As IO.Stream
    End Interface
End Namespace
