' Writes generated text to a file as UTF-8, creating the target directory first, then echoes the
' file name and content to the console.
Imports System.IO
Imports System.Text
Imports GenDotNet.Task.Common

Public Class WriteOutputService
    Implements GenDotNet.Task.Common.IWriteOutputService

    Public Sub WriteOutput(ByVal outputString As String, ByVal outputFileName As String) Implements Common.IWriteOutputService.WriteOutput

        Dim directoryName As String = Path.GetDirectoryName(outputFileName)

        ' A bare file name has an empty directory part, so creation is skipped and the file lands
        ' in the current directory.
        If Not String.IsNullOrEmpty(directoryName) AndAlso Not Directory.Exists(directoryName) Then
            Directory.CreateDirectory(directoryName)
        End If
        ' Append is False, so an existing file is replaced.
        My.Computer.FileSystem.WriteAllText(outputFileName, outputString, False, Encoding.UTF8)

        Console.WriteLine("WriteOutputService***" + outputFileName + "***")
        Console.WriteLine(outputString)
    End Sub
End Class
