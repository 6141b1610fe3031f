' Stand-in for s3pi's WrapperDealer: hands out a resource's data, with no wrappers.
Imports s3pi.Interfaces

Namespace WrapperDealer
    Public Class WrapperDealer
        Public Shared Function GetResource(APIversion As Integer, pkg As IPackage, rie As IResourceIndexEntry) As IResource
            Return DirectCast(rie, IResource)
        End Function
    End Class
End Namespace
