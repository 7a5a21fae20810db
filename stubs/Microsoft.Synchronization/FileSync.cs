// Stands in for the Microsoft Sync Framework (Microsoft.Synchronization, Microsoft.Synchronization.Files), which no
// registry serves. One-way file replication: every file of the source folder tree that is missing or differs
// (size or last write time) in the destination is copied there; files matching the filter's excludes are skipped.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Microsoft.Synchronization.Files;

namespace Microsoft.Synchronization
{
    public enum SyncDirectionOrder { Upload = 0, Download = 1 }

    public class SyncOrchestrator
    {
        public FileSyncProvider LocalProvider { get; set; }
        public FileSyncProvider RemoteProvider { get; set; }
        public SyncDirectionOrder Direction { get; set; }

        /// <summary>Upload copies from the local to the remote provider's folder, Download the other way.</summary>
        public void Synchronize()
        {
            var from = Direction == SyncDirectionOrder.Upload ? LocalProvider : RemoteProvider;
            var to = Direction == SyncDirectionOrder.Upload ? RemoteProvider : LocalProvider;
            Copy(new DirectoryInfo(from.RootDirectoryPath), to.RootDirectoryPath, from.ScopeFilter);
        }

        static void Copy(DirectoryInfo source, string dest, FileSyncScopeFilter filter)
        {
            Directory.CreateDirectory(dest);
            foreach (var f in source.GetFiles())
            {
                if (filter != null && filter.Excludes(f.Name)) continue;
                var target = new FileInfo(Path.Combine(dest, f.Name));
                if (target.Exists && target.Length == f.Length && target.LastWriteTimeUtc == f.LastWriteTimeUtc) continue;
                f.CopyTo(target.FullName, true);
                File.SetLastWriteTimeUtc(target.FullName, f.LastWriteTimeUtc);
            }
            foreach (var d in source.GetDirectories())
                Copy(d, Path.Combine(dest, d.Name), filter);
        }
    }
}

namespace Microsoft.Synchronization.Files
{
    [Flags]
    public enum FileSyncOptions { None = 0 }

    /// <summary>Names of files left out of replication; * and ? are wildcards, case is ignored.</summary>
    public class FileSyncScopeFilter
    {
        public List<string> FileNameExcludes { get; } = new List<string>();

        internal bool Excludes(string fileName)
        {
            foreach (var pattern in FileNameExcludes)
            {
                string rx = "^" + Regex.Escape(pattern).Replace(@"\*", ".*").Replace(@"\?", ".") + "$";
                if (Regex.IsMatch(fileName, rx, RegexOptions.IgnoreCase)) return true;
            }
            return false;
        }
    }

    /// <summary>One replica: a folder tree, with the filter applied to it.</summary>
    public class FileSyncProvider
    {
        public FileSyncProvider(Guid replicaId, string rootDirectoryPath, FileSyncScopeFilter scopeFilter, FileSyncOptions fileSyncOptions)
        {
            RootDirectoryPath = rootDirectoryPath;
            ScopeFilter = scopeFilter;
        }

        public string RootDirectoryPath { get; }
        public FileSyncScopeFilter ScopeFilter { get; }
    }
}
