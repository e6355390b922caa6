/*
 * Attaches policy ids, with read or write denial flags, to classes, interfaces or methods, and
 * allows several on one target.
 */
using System;

namespace braraVio.Data.Security
{
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface | AttributeTargets.Method, AllowMultiple = true)]
    public class AssignPolicyAttribute : Attribute
    {
        public Guid PolicyId { get; set; }
        public bool DenyRead { get; set; }
        public bool DenyWrite { get; set; }

        public AssignPolicyAttribute()
        { }
        public AssignPolicyAttribute(Guid policyId)
        {
            this.PolicyId = policyId;
        }
        /// <summary>
        /// Attribute arguments cannot be of type Guid, so usages pass the id as text here;
        /// malformed text makes Guid.Parse throw FormatException.
        /// </summary>
        public AssignPolicyAttribute(string policyId)
        {
            this.PolicyId = Guid.Parse(policyId);
        }
    }
}
