' Stand-in for the Windows Script Runtime COM library (Scripting.FileSystemObject) as the printing code uses it.
Namespace Scripting

    Public Class FileSystemObject
        Public Function FileExists(fileSpec As String) As Boolean
            Return File.Exists(fileSpec)
        End Function
    End Class

End Namespace
