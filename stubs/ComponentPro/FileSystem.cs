// Stand-in for ComponentPro.IO listing and statistics types of the commercial ComponentPro library.
using System.Collections.ObjectModel;

namespace ComponentPro.IO
{
    public class AbstractFileInfo
    {
        public AbstractFileInfo(string name)
        {
            Name = name;
        }

        public string Name { get; private set; }
    }

    public class FileInfoCollection : Collection<AbstractFileInfo>
    {
    }

    public class FileSystemTransferStatistics
    {
    }
}
