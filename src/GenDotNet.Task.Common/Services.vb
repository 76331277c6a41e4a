' The services a generation task calls, in the order it calls them.

Public Interface ICheckOutService
    ''' <summary>
    ''' Takes the output file path before anything is generated; CheckOutStatus declares only None,
    ''' so None is the only status a caller can compare against.
    ''' </summary>
    Function CheckOut(ByVal filePath As String) As CheckOutStatus
End Interface

Public Interface IShouldOverwriteService
    ''' <summary>
    ''' OverwriteMode and ShouldOverwriteStatus each declare one member, Always and [True]; the
    ''' brackets are needed because True is a keyword.
    ''' </summary>
    Function ShouldOverwrite(ByVal fileName As String, ByVal overWriteMode As OverwriteMode) As ShouldOverwriteStatus
End Interface

Public Interface ILinqToXmlProcess
    ''' <summary>
    ''' Takes the input as raw text rather than an XElement, plus where to find the add-in and the
    ''' template. linqGeneratorBase is ByRef so the caller gets back the activated add-in and can
    ''' pass it in again to reuse it; it stays Nothing when no add-in is found.
    ''' </summary>
    Function Generate(ByVal inputXml As String, ByVal addInRoot As String, ByVal addInName As String, ByVal templateName As String, ByVal templateDirectory As String, ByRef linqGeneratorBase As GenDotNet.LinqGeneratorHostView.LinqGeneratorBase) As String
End Interface

Public Interface ICodeSmithProcessService
    ''' <summary>
    ''' Takes the input already parsed, and the name of the assembly that holds the template.
    ''' </summary>
    Function Generate(ByVal inputXml As XElement, ByVal templateName As String, ByVal templateAssemblyName As String) As String
End Interface

Public Interface IXsltProcessService
    Function Generate(ByVal inputXml As XElement, ByVal templateName As String, ByVal templateAssemblyName As String) As String
End Interface

''' <summary>
''' A LINQ to XML template: turns the input XML into the generated text.
''' </summary>
Public Interface IClassOutput
    Function GetOutput(ByVal nameSpaceName As String, ByVal inputXml As XElement) As String
End Interface

Public Interface IWriteOutputService
    ''' <summary>
    ''' The content comes first and the target file second.
    ''' </summary>
    Sub WriteOutput(ByVal outputString As String, ByVal outputFileName As String)
End Interface

Public Interface IHashService
    Function Hash(ByVal filePath As String) As HashStatus
End Interface

Public Interface ICheckInService
    Function CheckIn(ByVal filePath As String) As CheckInStatus
End Interface

Public Enum CheckOutStatus
    None
End Enum

Public Enum OverwriteMode
    Always
End Enum

Public Enum ShouldOverwriteStatus
    [True]
End Enum

Public Enum HashStatus
    None
End Enum

Public Enum CheckInStatus
    None
End Enum
