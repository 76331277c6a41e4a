''' <summary>
''' Runs the task's services through their public calls: writing a file, LINQ to XML generation with
''' add-in activation, the fixed answers of the other services, and workflow tracking. The LINQ to
''' XML test depends on the process's current directory, because the add-in pipeline is found at
''' ..\..\..\LinqGeneratorAddIns relative to it; the test moves it and puts it back. NameTemplate
''' gives output that is easy to check, and RecordingChannel records each tracked event for
''' comparison.
''' </summary>
Public Class ServicesTests
    <Fact>
    Public Sub WriteOutputMakesTheFolderAndReplacesOldContent()
        ' A fresh GUID folder keeps runs apart, and its "out" subfolder does not exist yet, so the
        ' first write must create it.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim file As String = Path.Combine(folder, "out", "Output.vb")
        Try
            Dim service As New WriteOutputService()
            ' The first text is longer, so any leftover tail from it would show if the second
            ' write did not replace the whole file.
            service.WriteOutput("first, and longer", file)
            service.WriteOutput("second", file)
            Assert.Equal("second", System.IO.File.ReadAllText(file))
        Finally
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub LinqToXmlGeneratesWithATemplateOfTheCallersAssembly()
        Dim service As New LinqToXmlProcessService()
        Dim assemblyName As String = GetType(NameTemplate).Assembly.GetName().Name
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim generator As LinqGeneratorBase = Nothing
        ' From here ..\..\..\LinqGeneratorAddIns reaches the pipeline that the build lays out.
        Environment.CurrentDirectory = folder

        ' NameTemplate returns namespace, dot, root local name; the root is "input", so the
        ' expected text also shows which namespace name the template was given.
        Assert.Equal("nspace.input", service.Generate("<input/>", assemblyName, "LinqGenerator", "GenDotNet.Task.Tests.NameTemplate", folder, generator))
        Dim activated As LinqGeneratorBase = generator
        Assert.NotNull(activated)
        ' A lower-case short name still finds the template, and passing the activated generator
        ' back in returns the same instance rather than a new one.
        Assert.Equal("nspace.input", service.Generate("<input/>", assemblyName, "LinqGenerator", "nametemplate", folder, generator))
        Assert.Same(activated, generator)
        Assert.Null(service.Generate("<input/>", assemblyName, "LinqGenerator", "NoSuchTemplate", folder, generator))
        ' ServicesTests exists in the assembly but does not implement IClassOutput, so like an
        ' unknown name it yields Nothing.
        Assert.Null(service.Generate("<input/>", assemblyName, "LinqGenerator", "ServicesTests", folder, generator))

        ' A pipeline folder that holds no add-in hands back no generator, and the template still runs.
        Dim root As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(Path.Combine(root, "LinqGeneratorAddIns"))
        ' Three folders below root, so ..\..\..\LinqGeneratorAddIns resolves to the empty folder.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(root, "a", "b", "c")).FullName
        ' Cleared so the Null check below proves nothing was activated, rather than an old
        ' instance being reused.
        generator = Nothing
        Try
            Assert.Equal("nspace.input", service.Generate("<input/>", assemblyName, "LinqGenerator", "nametemplate", folder, generator))
            Assert.Null(generator)
        Finally
            ' The current directory is moved out of the tree before the tree is deleted.
            Environment.CurrentDirectory = folder
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub OtherServicesHandBackTheirFirstAnswers()
        Assert.Equal(ShouldOverwriteStatus.True, New ShouldOverwriteService().ShouldOverwrite("Output.vb", OverwriteMode.Always))
        Assert.Equal(CheckOutStatus.None, New CheckOutService().CheckOut("Output.vb"))
        Assert.Equal(HashStatus.None, New HashService().Hash("Output.vb"))
        Assert.Equal(CheckInStatus.None, New CheckInService().CheckIn("Output.vb"))
        Assert.Null(New XsltProcessService().Generate(<input/>, "Template", "Templates"))
        Assert.Null(New CodeSmithProcessService().Generate(<input/>, "Template", "Templates"))
    End Sub

    <Fact>
    Public Sub TrackingSendsTheEventsOfThePingObjectsTrackPoints()
        Dim tracked As New RecordingChannel()
        Dim runtime As New WorkflowRuntime()
        ' Me is the ping object; its assembly also holds RecordingChannel.GetTrackPoints, which
        ' supplies the track points.
        runtime.AddService(New GenDotNet.Task.Common.TrackingService(tracked, Me))
        runtime.CreateWorkflow(GetType(ServicesTests)).Start()
        Dim reloaded As WorkflowInstance = runtime.CreateWorkflow(GetType(ServicesTests))
        ' After the profiles are reloaded the instance is still tracked, so two runs give four
        ' events.
        reloaded.ReloadTrackingProfiles()
        reloaded.Start()
        Assert.Equal(New TrackingWorkflowEvent() {TrackingWorkflowEvent.Started, TrackingWorkflowEvent.Completed, TrackingWorkflowEvent.Started, TrackingWorkflowEvent.Completed}, tracked.Events.ToArray())

        Dim untracked As New RecordingChannel()
        runtime = New WorkflowRuntime()
        ' With no ping object, no track points apply and nothing is sent.
        runtime.AddService(New GenDotNet.Task.Common.TrackingService(untracked))
        runtime.CreateWorkflow(GetType(ServicesTests)).Start()
        Assert.Empty(untracked.Events)
    End Sub
End Class

Public Class NameTemplate
    Implements IClassOutput

    Public Function GetOutput(ByVal nameSpaceName As String, ByVal inputXml As XElement) As String Implements IClassOutput.GetOutput
        Return nameSpaceName & "." & inputXml.Name.LocalName
    End Function
End Class

Public Class RecordingChannel
    Inherits TrackingChannel

    Public ReadOnly Events As New List(Of TrackingWorkflowEvent)

    ''' <summary>
    ''' Matches only the Started and Completed events.
    ''' </summary>
    Public Shared Function GetTrackPoints() As WorkflowTrackPointCollection
        Dim point As New WorkflowTrackPoint()
        point.MatchingLocation.Events.Add(TrackingWorkflowEvent.Started)
        point.MatchingLocation.Events.Add(TrackingWorkflowEvent.Completed)
        Return New WorkflowTrackPointCollection() From {point}
    End Function

    Protected Overrides Sub Send(ByVal record As TrackingRecord)
        Events.Add(DirectCast(record, WorkflowTrackingRecord).TrackingWorkflowEvent)
    End Sub

    Protected Overrides Sub InstanceCompletedOrTerminated()
    End Sub
End Class
