/*
 * Event data carrying one Project, readable through Project and set only by the constructor.
 */
using System;

namespace TalbeNia.Shared
{
    public class ProjectEventArgs : System.EventArgs
    {
        private Project _project;
        public Project Project { get { return _project; } }
        
        public ProjectEventArgs(Project thisProject) { this._project = thisProject; }
    }
}
