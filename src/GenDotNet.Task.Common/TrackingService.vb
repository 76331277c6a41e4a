Imports System.Workflow.Runtime.Tracking.TrackingService
Imports System.Workflow.Runtime.Tracking
Imports System.Workflow.Runtime
Imports System.Workflow.ComponentModel
Imports System.Reflection

Public Class TrackingService

    Inherits System.Workflow.Runtime.Tracking.TrackingService

    Private ReadOnly mChannel As TrackingChannel
    Private ReadOnly mPingObjects() As Object

    Public Sub New(ByVal channel As TrackingChannel, ByVal ParamArray pingObjects() As Object)
        Me.mChannel = channel
        Me.mPingObjects = pingObjects
    End Sub

    ' Returns the tracking profile for the given workflow instance. Because this is
    '   a service, we do not know any information about the workflow type or
    '   runtime instance, so we simply return the same profile, regardless.
    ' Always returning the same profile means the runtime will always track all 
    '   the activities in all the workflows instances it services.
    Protected Overrides Function GetProfile(ByVal workflowInstanceId As Guid) As TrackingProfile
        Return GetProfileInternal()
    End Function


    Protected Overrides Function GetProfile(ByVal workflowType As Type, ByVal profileVersionId As Version) As System.Workflow.Runtime.Tracking.TrackingProfile
        Return Me.GetProfileInternal()
    End Function

    ' Customized implementation of TryGetProfile
    '   Always returns the profile calculated in GetProfileInternal
    ' IMPORTANT! Your implementation of this method must be re-entrant and thread-safe
    Protected Overrides Function TryGetProfile(ByVal workflowType As System.Type, ByRef profile As System.Workflow.Runtime.Tracking.TrackingProfile) As Boolean

        profile = Me.GetProfileInternal

        Return True
    End Function


    Protected Overrides Function TryReloadProfile(ByVal workflowType As System.Type, ByVal workflowInstanceId As System.Guid, ByRef profile As System.Workflow.Runtime.Tracking.TrackingProfile) As Boolean
        If profile Is Nothing Then
            ' The version argument is not used, so Nothing is enough.
            profile = Me.GetProfile(workflowType, Nothing)

            ' TryReloadTrackingProfile worked
            Return True
        End If

        ' This extension is meant for simplicity in tracking, not versioning.
        '   The profile shouldn't change so we can assume that if TryReloadTracking
        '   profile is called with a non-null profile, it's all set. No need to try again
        Return False
    End Function

    ' Returns the tracking channel for the given set of tracking parameters. Because
    '   this is a service, we do not know any information about the workflow type or
    '   runtime instance, so we simply return the same channel, regardless.
    Protected Overrides Function GetTrackingChannel( _
        ByVal parameters As TrackingParameters _
        ) As TrackingChannel
        ' Every workflow instance writes to this one channel.
        Return mChannel
    End Function

    ''' <summary>
    ''' Each call builds a new profile and repeats the full reflection scan.
    ''' </summary>
    Protected Overridable Function GetProfileInternal() As TrackingProfile

        Dim profile As New TrackingProfile()
        ' GetType() gives the runtime type, so a subclass defined elsewhere scans its own
        ' assembly, not this one.
        Dim thisAssembly As Assembly = Me.GetType().Assembly()

        SetTrackPoints(profile, thisAssembly)

        Dim oPingObject As Object
        Dim scanned As New HashSet(Of Assembly) From {thisAssembly}
        ' Each object is used only to find its assembly, and each assembly, including this one,
        ' is scanned once. An item that is Nothing throws here.
        For Each oPingObject In Me.mPingObjects
            If scanned.Add(oPingObject.GetType().Assembly) Then
                SetTrackPoints(profile, oPingObject.GetType().Assembly)
            End If
        Next

        Return profile

    End Function

    ''' <summary>
    ''' Only static methods that take no arguments can be called here, because they are invoked
    ''' with no target and no arguments. Name matching ignores case. If a type has more than one
    ''' method with the same name, GetMethod throws instead of skipping the type.
    ''' </summary>
    Private Sub SetTrackPoints(ByVal profile As TrackingProfile, ByVal assem As Assembly)

        For Each t As Type In assem.GetTypes()

            Dim met As MethodInfo
            Dim acolExist As ActivityTrackPointCollection
            Dim wcolExist As WorkflowTrackPointCollection
            Dim ucolExist As UserTrackPointCollection

            met = t.GetMethod("GetTrackPoints", BindingFlags.Public Or _
                    BindingFlags.Static Or BindingFlags.NonPublic Or _
                    BindingFlags.IgnoreCase)
            If Not met Is Nothing Then
                ' The same GetTrackPoints method is checked against both collection types, so
                ' it can supply activity or workflow track points. Any other return value adds
                ' nothing.
                acolExist = TryCast(met.Invoke(Nothing, Nothing), ActivityTrackPointCollection)
                If Not acolExist Is Nothing Then
                    profile.ActivityTrackPoints.AddRange(acolExist)
                End If
                wcolExist = TryCast(met.Invoke(Nothing, Nothing), WorkflowTrackPointCollection)
                If Not wcolExist Is Nothing Then
                    profile.WorkflowTrackPoints.AddRange(wcolExist)
                End If
            End If

            met = t.GetMethod("GetUserTrackPoints", BindingFlags.Public Or _
                    BindingFlags.Static Or BindingFlags.NonPublic Or _
                    BindingFlags.IgnoreCase)
            If Not met Is Nothing Then
                ucolExist = TryCast(met.Invoke(Nothing, Nothing), UserTrackPointCollection)
                If Not ucolExist Is Nothing Then
                    profile.UserTrackPoints.AddRange(ucolExist)
                End If
            End If

        Next

    End Sub
End Class
