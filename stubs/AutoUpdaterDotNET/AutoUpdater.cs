// Stands in for the AutoUpdater.NET update service (AutoUpdaterDotNET.AutoUpdater), which no registry serves.
// Plain stand-in for a host service: it contacts nothing and always finds that no update is available.
using System;

namespace AutoUpdaterDotNET
{
    public static class AutoUpdater
    {
        /// <summary>The version the caller reports as installed.</summary>
        public static Version InstalledVersion { get; set; }

        /// <summary>Starts the update check against the given feed: no update is available, so nothing is shown.</summary>
        public static void Start(string appCast)
        {
        }
    }
}
