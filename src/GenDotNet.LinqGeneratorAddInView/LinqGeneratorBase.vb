''' <summary>
''' The add-in's view of the LinqGenerator: what an add-in derives from.
''' </summary>
<System.AddIn.Pipeline.AddInBase()>
Public MustInherit Class LinqGeneratorBase
End Class
