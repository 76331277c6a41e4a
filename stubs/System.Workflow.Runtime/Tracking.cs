// Stand-in for .NET Framework's System.Workflow.Runtime tracking types: Mono's assembly of that name
// is an empty shell. It holds only the members this program calls.
using System.Collections.Generic;

namespace System.Workflow.Runtime.Tracking
{
    public abstract class TrackingService
    {
        protected internal abstract TrackingProfile GetProfile(Guid workflowInstanceId);

        protected internal abstract TrackingProfile GetProfile(Type workflowType, Version profileVersionId);

        protected internal abstract bool TryGetProfile(Type workflowType, out TrackingProfile profile);

        protected internal abstract bool TryReloadProfile(Type workflowType, Guid workflowInstanceId, out TrackingProfile profile);

        protected internal abstract TrackingChannel GetTrackingChannel(TrackingParameters parameters);
    }

    public abstract class TrackingChannel
    {
        protected internal abstract void Send(TrackingRecord record);

        protected internal abstract void InstanceCompletedOrTerminated();
    }

    /// <summary>What a tracking service is handed for the instance it gives a channel to.</summary>
    public class TrackingParameters
    {
        /// <summary>
        /// Carries no data here, while the .NET Framework's TrackingParameters give the service the
        /// instance id and workflow type being tracked.
        /// </summary>
        internal TrackingParameters()
        {
        }
    }

    public class TrackingProfile
    {
        private readonly ActivityTrackPointCollection _activityTrackPoints = new ActivityTrackPointCollection();
        private readonly WorkflowTrackPointCollection _workflowTrackPoints = new WorkflowTrackPointCollection();
        private readonly UserTrackPointCollection _userTrackPoints = new UserTrackPointCollection();

        public ActivityTrackPointCollection ActivityTrackPoints
        {
            get { return _activityTrackPoints; }
        }

        public WorkflowTrackPointCollection WorkflowTrackPoints
        {
            get { return _workflowTrackPoints; }
        }

        public UserTrackPointCollection UserTrackPoints
        {
            get { return _userTrackPoints; }
        }
    }

    public class ActivityTrackPoint
    {
    }

    public class UserTrackPoint
    {
    }

    public class WorkflowTrackPoint
    {
        private readonly WorkflowTrackingLocation _matchingLocation = new WorkflowTrackingLocation();

        public WorkflowTrackingLocation MatchingLocation
        {
            get { return _matchingLocation; }
        }
    }

    public class WorkflowTrackingLocation
    {
        private readonly IList<TrackingWorkflowEvent> _events = new List<TrackingWorkflowEvent>();

        public IList<TrackingWorkflowEvent> Events
        {
            get { return _events; }
        }
    }

    public class ActivityTrackPointCollection : List<ActivityTrackPoint>
    {
    }

    public class WorkflowTrackPointCollection : List<WorkflowTrackPoint>
    {
    }

    public class UserTrackPointCollection : List<UserTrackPoint>
    {
    }

    /// <summary>
    /// Only two workflow events exist here; the .NET Framework's enum also has others, such as
    /// Created, Idle, Suspended and Terminated.
    /// </summary>
    public enum TrackingWorkflowEvent
    {
        Completed,
        Started
    }

    public abstract class TrackingRecord
    {
    }

    public class WorkflowTrackingRecord : TrackingRecord
    {
        internal WorkflowTrackingRecord(TrackingWorkflowEvent trackingWorkflowEvent)
        {
            TrackingWorkflowEvent = trackingWorkflowEvent;
        }

        public TrackingWorkflowEvent TrackingWorkflowEvent { get; private set; }
    }
}
