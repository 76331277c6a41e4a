' Answers every overwrite question with True after writing a console trace, whatever the file name
' and mode.
Imports GenDotNet.Task.Common

Public Class ShouldOverwriteService
    Implements IShouldOverwriteService

    Public Function ShouldOverwrite(ByVal fileName As String, ByVal overWriteMode As Common.OverwriteMode) As Common.ShouldOverwriteStatus Implements Common.IShouldOverwriteService.ShouldOverwrite
        Console.WriteLine("Should Overwrite")
        Return ShouldOverwriteStatus.True
    End Function
End Class
