Imports System.IO
Imports GenDotNet.Task.Services
Imports Xunit

Public Class ServicesTests
    <Fact>
    Public Sub WriteOutputMakesTheFolderAndReplacesOldContent()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim file As String = Path.Combine(folder, "out", "Output.vb")
        Try
            Dim service As New WriteOutputService()
            service.WriteOutput("first, and longer", file)
            service.WriteOutput("second", file)
            Assert.Equal("second", System.IO.File.ReadAllText(file))
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub
End Class
