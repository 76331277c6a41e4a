''' <summary>
''' Logs the service name to the console and returns Nothing as the check-out status, without
''' reading the file path.
''' </summary>
Public Class CheckOutService
    Implements GenDotNet.Task.Common.ICheckOutService

    Public Function CheckOut(ByVal filePath As String) As Common.CheckOutStatus Implements Common.ICheckOutService.CheckOut
        Console.WriteLine("CheckOutService")
        Return Nothing
    End Function
End Class
