''' <summary>
''' A LINQ to XML template: turns a Class element with Property elements into a Visual Basic class.
''' </summary>
Public Class ClassTemplate
    Implements IClassOutput

    Public Function GetOutput(ByVal nameSpaceName As String, ByVal inputXml As XElement) As String Implements IClassOutput.GetOutput
        Dim lines = {"Namespace " & nameSpaceName, "    Public Class " & inputXml.@Name}.
            Concat(From p In inputXml.Elements("Property") Select "        Public Property " & p.@Name & " As " & p.@Type).
            Concat({"    End Class", "End Namespace"})
        Return String.Join(Environment.NewLine, lines)
    End Function
End Class
