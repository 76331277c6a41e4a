' Logs a console trace and returns Nothing for every call, ignoring the input XML, template name
' and template assembly name.
Imports System.Xml.Linq
Imports GenDotNet.Task.Common

Public Class CodeSmithProcessService
    Implements GenDotNet.Task.Common.ICodeSmithProcessService

    Public Function Generate(ByVal inputXml As System.Xml.Linq.XElement, ByVal templateName As String, ByVal templateAssemblyName As String) As String Implements Common.ICodeSmithProcessService.Generate
        Console.WriteLine("CodeSmithProcess")
        Return Nothing
    End Function
End Class
