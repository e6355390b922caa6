/*
 * Returns names of methods further up the call stack by reading stack frames at run time.
 * NoInlining keeps each helper as its own frame 0, so frame 1, the default level, is the method
 * that called the helper.
 */
using System.Diagnostics;
using System.Reflection;
using System.Runtime.CompilerServices;

// ReSharper disable once CheckNamespace
namespace braraVio.Common.ComponentModel;

public static class CompilerServices
{
    [MethodImpl(MethodImplOptions.NoInlining)]
    public static string GetCurrentMethod()
    {
        StackTrace st = new ();
        return st.GetFrame(1)!.GetMethod()!.Name;
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public static string GetCallingMemberName(int level = 1)
    {
        StackFrame sf = new (level);
        return sf.GetMethod()!.Name;
    }

    [MethodImpl(MethodImplOptions.NoInlining)]
    public static string GetCallingMemberClassAndName(int level = 1)
    {
        StackFrame sf = new (level);
        MethodBase mb = sf.GetMethod()!;
        return $"{mb.DeclaringType?.Name ?? "unknown"}.{mb.Name}";
    }
}
