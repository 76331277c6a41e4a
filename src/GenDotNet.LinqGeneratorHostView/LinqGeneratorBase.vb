''' <summary>
''' The host's view of the LinqGenerator add-in, activated through System.AddIn.
''' </summary>
Public MustInherit Class LinqGeneratorBase
End Class
