using System;
using System.Collections.Generic;

namespace TalbeNia.Shared
{
    /// <summary>
    /// A node of the protocol rule: its attributes, its child rules by name and its value.
    /// </summary>
    public class RuleEntity
    {
        private string _name;
        private Dictionary<string, string> _attributes = new Dictionary<string, string>();
        private Dictionary<string, RuleEntity> _childRules = new Dictionary<string, RuleEntity>();

        public RuleEntity(string name)
        {
            _name = name;
        }

        public string Name
        {
            get { return _name; }
        }

        public Dictionary<string, string> Attributes
        {
            get { return _attributes; }
        }

        public Dictionary<string, RuleEntity> ChildRules
        {
            get { return _childRules; }
        }

        public object Value { get; set; }
    }
}
