''' <summary>
''' Does a generation task's part as the caller of the services: checks the output out, asks whether
''' to overwrite it, generates it, writes it, hashes it and checks it in, then runs one Workflow
''' instance with the TrackingService added. The LinqGenerator add-in is found under
''' ..\..\..\LinqGeneratorAddIns, relative to the working folder.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        If args.Length < 3 Then
            Console.WriteLine("Usage: GenDotNetTaskExample <input xml file> <template> <output file> [LinqToXml|Xslt|CodeSmith]")
            Return
        End If
        Dim inputXml As String = File.ReadAllText(args(0))
        Dim templateName As String = args(1)
        Dim outputFile As String = args(2)
        Dim templateAssemblyName As String = GetType(Program).Assembly.GetName().Name

        Console.WriteLine("Check-out: {0}", New CheckOutService().CheckOut(outputFile))
        Console.WriteLine("Should overwrite: {0}", New ShouldOverwriteService().ShouldOverwrite(outputFile, OverwriteMode.Always))
        Dim output As String
        Select Case If(args.Length > 3, args(3), "LinqToXml")
            Case "Xslt"
                output = New XsltProcessService().Generate(XElement.Parse(inputXml), templateName, templateAssemblyName)
            Case "CodeSmith"
                output = New CodeSmithProcessService().Generate(XElement.Parse(inputXml), templateName, templateAssemblyName)
            Case Else
                Dim linqGenerator As GenDotNet.LinqGeneratorHostView.LinqGeneratorBase = Nothing
                output = New LinqToXmlProcessService().Generate(inputXml, templateAssemblyName, "LinqGenerator", templateName, AppDomain.CurrentDomain.BaseDirectory, linqGenerator)
                Console.WriteLine("LinqGenerator add-in: {0}", linqGenerator)
        End Select
        Call New WriteOutputService().WriteOutput(output, outputFile)
        Console.WriteLine("Hash: {0}", New HashService().Hash(outputFile))
        Console.WriteLine("Check-in: {0}", New CheckInService().CheckIn(outputFile))

        Dim channel As New ConsoleTrackingChannel()
        Dim runtime As New WorkflowRuntime()
        ' The channel is also the ping object: its assembly holds GetTrackPoints.
        runtime.AddService(New GenDotNet.Task.Common.TrackingService(channel, channel))
        runtime.CreateWorkflow(GetType(Program)).Start()
    End Sub
End Module

''' <summary>
''' Prints each tracking record it is sent.
''' </summary>
Public Class ConsoleTrackingChannel
    Inherits TrackingChannel

    ''' <summary>
    ''' The workflow events to track, found by TrackingService in the ping object's assembly.
    ''' </summary>
    Public Shared Function GetTrackPoints() As WorkflowTrackPointCollection
        Dim point As New WorkflowTrackPoint()
        point.MatchingLocation.Events.Add(TrackingWorkflowEvent.Started)
        point.MatchingLocation.Events.Add(TrackingWorkflowEvent.Completed)
        Return New WorkflowTrackPointCollection() From {point}
    End Function

    Protected Overrides Sub Send(ByVal record As TrackingRecord)
        Console.WriteLine("Tracking: workflow {0}", DirectCast(record, WorkflowTrackingRecord).TrackingWorkflowEvent)
    End Sub

    Protected Overrides Sub InstanceCompletedOrTerminated()
        Console.WriteLine("Tracking: instance done")
    End Sub
End Class
