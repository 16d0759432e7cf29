using System;

namespace Galtarix.Capture.WmiProvider
{
    /// <summary>A capture queue (a process of the workflow) as published to WMI.</summary>
    public interface ICaptureQueue
    {
        UInt32 Id { get; }
        String Name { get; }
        String Description { get; }
        String Program { get; }
        UInt32 Length { get; }
    }

    /// <summary>A capture site as published to WMI: its version, identity and queues.</summary>
    public interface ICaptureSite
    {
        UInt32 SiteId { get; }
        String VersionString { get; }
        String SiteName { get; }
        String SiteGuid { get; }
        GaltarixCapture_CaptureQueue[] Queues { get; }
    }
}
