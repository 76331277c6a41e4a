''' <summary>
''' Logs the service name to the console and returns Nothing as the check-in status, without using
''' the path.
''' </summary>
Public Class CheckInService
    Implements GenDotNet.Task.Common.ICheckInService

    Public Function CheckIn(ByVal filePath As String) As Common.CheckInStatus Implements Common.ICheckInService.CheckIn
        Console.WriteLine("CheckInService")
        Return Nothing
    End Function
End Class
