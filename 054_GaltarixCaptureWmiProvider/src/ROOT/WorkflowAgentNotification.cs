/*
 * Gives typed access to one WMI instance of the class named in CreatedClassName, in the namespace
 * named in CreatedWmiNamespace. Each property reads or writes the wrapped ManagementObject
 * directly. Objects come only from the static CreateInstance, which makes a new unsaved instance,
 * or from GetInstances, which wraps the query result. Changes reach WMI only when CommitObject
 * calls Put.
 */
namespace ROOT.GALTARIX.CAPTURE.GaltarixCapture
{
	using System;
	using System.ComponentModel;
	using System.Management;

	// The instance of the WMI class GaltarixCapture_WorkflowAgentNotification, typed as 053's Service
	// class is (members the provider uses only).
	public class WorkflowAgentNotification : System.ComponentModel.Component
	{
		private static string CreatedWmiNamespace = @"root\galtarix\capture";
		private static string CreatedClassName = "GaltarixCapture_WorkflowAgentNotification";

		/// <summary>
		/// Each property reads and writes this object, and its changes stay local until
		/// CommitObject.
		/// </summary>
		private ManagementObject PrivateLateBoundObject;

		private WorkflowAgentNotification(ManagementObject theObject)
		{
			PrivateLateBoundObject = theObject;
		}

		public uint id
		{
			// The casts unbox to uint, so a property that is null in WMI makes the getter throw.
			get { return (uint)PrivateLateBoundObject["id"]; }
			set { PrivateLateBoundObject["id"] = value; }
		}

		public uint queueIndex
		{
			get { return (uint)PrivateLateBoundObject["queueIndex"]; }
			set { PrivateLateBoundObject["queueIndex"] = value; }
		}

		public uint applicationIndex
		{
			get { return (uint)PrivateLateBoundObject["applicationIndex"]; }
			set { PrivateLateBoundObject["applicationIndex"] = value; }
		}

		public string hrSWRunName
		{
			get { return (string)PrivateLateBoundObject["hrSWRunName"]; }
			set { PrivateLateBoundObject["hrSWRunName"] = value; }
		}

		public string applicationActiveBatchName
		{
			get { return (string)PrivateLateBoundObject["applicationActiveBatchName"]; }
			set { PrivateLateBoundObject["applicationActiveBatchName"] = value; }
		}

		public uint applicationLogIndex
		{
			get { return (uint)PrivateLateBoundObject["applicationLogIndex"]; }
			set { PrivateLateBoundObject["applicationLogIndex"] = value; }
		}

		public string applicationLogItem
		{
			get { return (string)PrivateLateBoundObject["applicationLogItem"]; }
			set { PrivateLateBoundObject["applicationLogItem"] = value; }
		}

		public void CommitObject()
		{
			// Put writes the instance and the properties set so far back to WMI.
			PrivateLateBoundObject.Put();
		}

		/// <summary>
		/// Builds a new scope and class on each call; nothing is cached between calls.
		/// </summary>
		private static ManagementClass GetClass()
		{
			ManagementScope scope = new ManagementScope(CreatedWmiNamespace);
			return new ManagementClass(scope, new ManagementPath(CreatedClassName), null);
		}

		public static WorkflowAgentNotificationCollection GetInstances()
		{
			return new WorkflowAgentNotificationCollection(GetClass().GetInstances());
		}

		public static WorkflowAgentNotification CreateInstance()
		{
			// The new instance exists only in memory until CommitObject is called on it.
			return new WorkflowAgentNotification(GetClass().CreateInstance());
		}

		/// <summary>
		/// Holds the result of GetInstances and exposes only its Count.
		/// </summary>
		public class WorkflowAgentNotificationCollection
		{
			private ManagementObjectCollection privColObj;

			public WorkflowAgentNotificationCollection(ManagementObjectCollection objCollection)
			{
				privColObj = objCollection;
			}

			public int Count
			{
				get { return privColObj.Count; }
			}
		}
	}
}
