/*
 * Event data carrying one RuleEntity in a public field that handlers can reassign.
 */
using System;

namespace TalbeNia.Shared
{
    public class RuleEntityEventArgs : EventArgs
    {
        public RuleEntity RuleEntity;

        public RuleEntityEventArgs(RuleEntity ruleEntity)
        {
            this.RuleEntity = ruleEntity;
        }
    }
}
