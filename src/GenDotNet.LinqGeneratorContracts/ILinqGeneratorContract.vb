''' <summary>
''' The contract between the LinqGenerator add-in and its host.
''' </summary>
<System.AddIn.Pipeline.AddInContract()>
Public Interface ILinqGeneratorContract
    Inherits System.AddIn.Contract.IContract
End Interface
