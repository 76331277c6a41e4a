// Stand-in for the .NET Framework Workflow engine, whose Mono assembly is an empty shell. It runs no
// activities: an instance only starts and completes, and tells its tracking services so.
using System.Collections.Generic;
using System.Linq;
using System.Workflow.Runtime.Tracking;

namespace System.Workflow.Runtime
{
    public class WorkflowRuntime
    {
        private readonly List<object> _services = new List<object>();

        public void AddService(object service)
        {
            _services.Add(service);
        }

        public WorkflowInstance CreateWorkflow(Type workflowType)
        {
            return new WorkflowInstance(workflowType, _services.OfType<TrackingService>().ToList());
        }
    }

    public sealed class WorkflowInstance
    {
        private readonly Guid _instanceId = Guid.NewGuid();
        private readonly Type _workflowType;
        private readonly List<TrackingService> _trackingServices;
        private readonly Dictionary<TrackingService, TrackingProfile> _profiles = new Dictionary<TrackingService, TrackingProfile>();

        internal WorkflowInstance(Type workflowType, List<TrackingService> trackingServices)
        {
            _workflowType = workflowType;
            _trackingServices = trackingServices;
        }

        /// <summary>Runs the instance to completion, sending each tracking channel the workflow events its profile asks for.</summary>
        public void Start()
        {
            // Runs on the calling thread and executes no activities, while the .NET Framework's
            // Start hands the instance to the runtime's scheduler.
            foreach (TrackingService service in _trackingServices)
            {
                TrackingProfile profile;
                if (!_profiles.TryGetValue(service, out profile))
                {
                    if (!service.TryGetProfile(_workflowType, out profile))
                        profile = service.GetProfile(_workflowType, null);
                    _profiles[service] = profile;
                }
                TrackingChannel channel = service.GetTrackingChannel(new TrackingParameters());
                foreach (TrackingWorkflowEvent workflowEvent in new[] { TrackingWorkflowEvent.Started, TrackingWorkflowEvent.Completed })
                    if (profile.WorkflowTrackPoints.Any(p => p.MatchingLocation.Events.Contains(workflowEvent)))
                        channel.Send(new WorkflowTrackingRecord(workflowEvent));
                channel.InstanceCompletedOrTerminated();
            }
        }

        public void ReloadTrackingProfiles()
        {
            foreach (TrackingService service in _trackingServices)
            {
                TrackingProfile profile = null;
                if (service.TryReloadProfile(_workflowType, _instanceId, out profile))
                    _profiles[service] = profile;
            }
        }
    }
}
