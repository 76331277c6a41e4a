' Produces generated text by loading a template type from an assembly and asking it for output
' over parsed XML. Generate first fills the caller's ByRef LinqGeneratorBase through
' GetLinqGeneratorBase when none was passed, so one add-in can be reused across calls. It then
' resolves the assembly through GetAssembly and the type through GetTemplateType, and creates the
' type only if it implements IClassOutput. A failed lookup returns Nothing, while a missing
' assembly file or malformed XML still throws.
Imports System
Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports System.Reflection
Imports GenDotNet.Task.Common
Imports System.AddIn.Hosting
Imports GenDotNet.LinqGeneratorHostView
Imports System.AddIn

Public Class LinqToXmlProcessService
    Implements GenDotNet.Task.Common.ILinqToXmlProcess
    Public Function Generate(ByVal inputXml As String, ByVal addInRoot As String, ByVal addInName As String, ByVal templateName As String, ByVal templateDirectory As String, ByRef linqGeneratorBase As GenDotNet.LinqGeneratorHostView.LinqGeneratorBase) As String Implements Common.ILinqToXmlProcess.Generate
        Console.WriteLine("LinqToXmlProcessService")
        ' Activation runs only when the caller holds no instance, and the result can still be
        ' Nothing if no add-in is found or activation fails.
        If linqGeneratorBase Is Nothing Then
            linqGeneratorBase = GetLinqGeneratorBase(addInRoot, addInName)
        End If

        Dim templateAssembly As Assembly = GetAssembly(addInRoot, templateDirectory)
        If templateAssembly Is Nothing Then
            Return Nothing
        End If

        Dim templateType As Type = GetTemplateType(templateAssembly, templateName)
        If templateType Is Nothing Then
            Return Nothing
        End If

        ' Checking assignability before creating the instance keeps TryCast from yielding Nothing
        ' and GetOutput from being called on a null reference.
        If Not (GetType(IClassOutput).IsAssignableFrom(templateType)) Then
            Return Nothing
        End If

        Dim template = TryCast(Activator.CreateInstance(templateType), Common.IClassOutput)
        ' Whitespace and line information are kept on the parsed tree so the template sees the
        ' input's spacing and positions.
        Dim inputXElement = XElement.Parse(inputXml, LoadOptions.PreserveWhitespace Or LoadOptions.SetLineInfo)
        ' GetOutput always receives the literal string nspace as its first argument.
        Return template.GetOutput("nspace", inputXElement)
    End Function

    Private Function GetAssembly(ByVal assemblyName As String, ByVal assemblyDirectory As String) As Assembly
        'Determine if Assembly has loaded
        For Each domainAssembly In AppDomain.CurrentDomain.GetAssemblies()
            If domainAssembly.GetName().Name = assemblyName Then
                Return domainAssembly
            End If
        Next

        ' Reached only when no loaded assembly has exactly this simple name, and LoadFrom throws
        ' if the built path does not exist.
        Dim fileName As String = String.Concat(Path.Combine(assemblyDirectory, assemblyName.SubstringAfterLast(".")), ".dll")
        Return Assembly.LoadFrom(fileName)
    End Function

    Private Function GetTemplateType(ByVal assem As Assembly, ByVal templateName As String) As Type
        ' The full name is tried first, case-insensitively and without throwing on a miss;
        ' "Templates.Entity" matches here, while a bare "entity" needs the loop below.
        Dim assemType As Type = assem.[GetType](templateName, False, True)
        If Not (assemType Is Nothing) Then
            Return assemType
        Else
            ' The fallback compares only simple type names and returns the first match in GetTypes
            ' order when several namespaces share a name.
            For Each aType As Type In assem.GetTypes
                If aType.Name.Equals(templateName, StringComparison.InvariantCultureIgnoreCase) Then
                    Return aType
                End If
            Next
            Return Nothing
        End If

    End Function

    Private Function GetLinqGeneratorBase(ByVal addInRoot As String, ByVal addInName As String) As GenDotNet.LinqGeneratorHostView.LinqGeneratorBase
        Dim addInPath As String = Path.GetFullPath(addInRoot)
        addInPath = "..\..\..\LinqGeneratorAddIns"
        Try
            ' A failed cache update is only logged, so FindAddIns still runs.
            AddInStore.Update(addInPath)
        Catch ex As System.Exception
            Console.WriteLine(ex)
        End Try
        Dim addIns = AddInStore.FindAddIns(GetType(LinqGeneratorBase), addInPath)
        ' Only the first add-in found is used, and with none the function returns Nothing.
        Dim addInToken As AddInToken = addIns.FirstOrDefault()
        If Not addInToken Is Nothing Then
            Try
                ' Activation errors are logged and fall through to Nothing.
                Return addInToken.Activate(Of LinqGeneratorBase)(AddInSecurityLevel.FullTrust)
            Catch ex As System.Exception
                Console.WriteLine(ex)
            End Try
        End If
        Return Nothing
    End Function

End Class
