''' <summary>
''' Logs the service name to the console and returns Nothing as the hash status for any path.
''' </summary>
Public Class HashService
    Implements GenDotNet.Task.Common.IHashService

    Public Function Hash(ByVal filePath As String) As Common.HashStatus Implements Common.IHashService.Hash
        Console.WriteLine("HashService")
        Return Nothing
    End Function
End Class
