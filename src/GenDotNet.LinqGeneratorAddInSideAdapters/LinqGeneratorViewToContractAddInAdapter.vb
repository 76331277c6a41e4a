''' <summary>
''' Hands the add-in across the boundary as its contract.
''' </summary>
<System.AddIn.Pipeline.AddInAdapter()>
Public Class LinqGeneratorViewToContractAddInAdapter
    Inherits System.AddIn.Pipeline.ContractBase
    Implements GenDotNet.LinqGeneratorContracts.ILinqGeneratorContract

    Private ReadOnly mView As GenDotNet.LinqGeneratorAddInView.LinqGeneratorBase

    Public Sub New(ByVal view As GenDotNet.LinqGeneratorAddInView.LinqGeneratorBase)
        Me.mView = view
    End Sub
End Class
