''' <summary>
''' The LinqGenerator add-in that LinqToXmlProcessService activates.
''' </summary>
<System.AddIn.AddIn("LinqGenerator")>
Public Class LinqGenerator
    Inherits GenDotNet.LinqGeneratorAddInView.LinqGeneratorBase
End Class
