''' <summary>
''' Gives the host its view of the add-in's contract.
''' </summary>
<System.AddIn.Pipeline.HostAdapter()>
Public Class LinqGeneratorContractToViewHostAdapter
    Inherits GenDotNet.LinqGeneratorHostView.LinqGeneratorBase

    Private ReadOnly mContract As GenDotNet.LinqGeneratorContracts.ILinqGeneratorContract
    ' Keeps the contract alive for as long as this adapter lives.
    Private ReadOnly mHandle As System.AddIn.Pipeline.ContractHandle

    Public Sub New(ByVal contract As GenDotNet.LinqGeneratorContracts.ILinqGeneratorContract)
        Me.mContract = contract
        Me.mHandle = New System.AddIn.Pipeline.ContractHandle(contract)
    End Sub
End Class
