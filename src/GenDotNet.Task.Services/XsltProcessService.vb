''' <summary>
''' Logs a console trace and returns Nothing for any input XML, template name and template assembly.
''' </summary>
Public Class XsltProcessService
    Implements GenDotNet.Task.Common.IXsltProcessService

    Public Function Generate(ByVal inputXml As System.Xml.Linq.XElement, ByVal templateName As String, ByVal templateAssemblyName As String) As String Implements Common.IXsltProcessService.Generate
        Console.WriteLine("XsltProcessService")
        Return Nothing
    End Function
End Class
