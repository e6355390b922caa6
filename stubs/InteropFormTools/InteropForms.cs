// Stand-in for the Interop Forms Toolkit's InteropFormAttribute and InteropToolbox: the attribute
// marks a form that the toolkit's generator wraps for VB6 hosts (no wrapper is generated here); the
// toolbox is the object that My.InteropToolbox hands out, with no member that the project calls.
using System;

namespace Microsoft.InteropFormTools
{
    [AttributeUsage(AttributeTargets.Class, Inherited = false)]
    public sealed class InteropFormAttribute : Attribute
    {
    }

    public class InteropToolbox
    {
    }
}
