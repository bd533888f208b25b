/*
 * Plain holder that groups Projects under a category name and key; it has only getters and
 * setters.
 */
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    public class ProjectCategory
    {
        /// <summary>
        /// Category 이름
        /// </summary>
        private string _categoryName;
        public string CategoryName
        {
            get { return _categoryName; }
            set { _categoryName = value; }
        }

        /// <summary>
        /// Category Key
        /// </summary>
        private string _categoryKey;

        public string CategoryKey
        {
            get { return _categoryKey; }
            set { _categoryKey = value; }
        }

        private List<Project> _projects = new List<Project>();
        /// <summary>
        /// The setter replaces the list instance.
        /// </summary>
        public List<Project> Projects
        {
            get { return _projects; }
            set { _projects = value; }
        }
    }
}
