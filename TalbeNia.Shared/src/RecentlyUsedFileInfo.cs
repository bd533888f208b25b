using System;
using System.IO;

namespace TalbeNia.Shared
{
    /// <summary>
    /// A file of the recently used list: the full path, the name shown in the list and its folder.
    /// </summary>
    public class RecentlyUsedFileInfo
    {
        private string _fileName;

        public RecentlyUsedFileInfo(string fileName)
        {
            _fileName = fileName;
        }

        public string FileName
        {
            get { return _fileName; }
        }

        public string ListName
        {
            get { return Path.GetFileName(_fileName); }
        }

        public string Folder
        {
            get { return Path.GetDirectoryName(_fileName); }
        }

        /// <summary>
        /// True when both name the same file; case is ignored as on Windows.
        /// </summary>
        public bool CompareTo(RecentlyUsedFileInfo other)
        {
            return string.Equals(_fileName, other._fileName, StringComparison.OrdinalIgnoreCase);
        }
    }
}
