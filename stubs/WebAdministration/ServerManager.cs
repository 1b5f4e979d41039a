// Stand-in for Microsoft.Web.Administration: IIS's sites, applications and virtual directories.
// This machine runs no IIS, so a ServerManager starts with no sites; what is added to one is kept
// in memory, and CommitChanges has no configuration store to write to.
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Web.Administration
{
    public enum ObjectState
    {
        Starting = 0,
        Started = 1,
        Stopping = 2,
        Stopped = 3,
        Unknown = 4
    }

    public class ServerManager
    {
        public List<Site> Sites { get; } = new List<Site>();

        public void CommitChanges()
        {
        }
    }

    public class Site
    {
        public string Name { get; set; }
        public ObjectState State { get; private set; } = ObjectState.Stopped;
        public ApplicationCollection Applications { get; } = new ApplicationCollection();

        public ObjectState Start()
        {
            State = ObjectState.Started;
            return State;
        }
    }

    public class ApplicationCollection : List<Application>
    {
        /// <summary>The application at the given path ("/Name"), or null.</summary>
        public Application this[string path] =>
            this.FirstOrDefault(a => a.Path == "/" + path.TrimStart('/'));

        public Application Add(string path, string physicalPath)
        {
            var application = new Application { Path = "/" + path.TrimStart('/') };
            application.VirtualDirectories.Add(new VirtualDirectory { Path = "/", PhysicalPath = physicalPath });
            Add(application);
            return application;
        }
    }

    public class Application
    {
        public string Path { get; set; }
        public string ApplicationPoolName { get; set; }
        public List<VirtualDirectory> VirtualDirectories { get; } = new List<VirtualDirectory>();
    }

    public class VirtualDirectory
    {
        public string Path { get; set; }
        public string PhysicalPath { get; set; }
    }
}
