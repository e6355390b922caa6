/*
 * Throws a bare InvalidOperationException from one shared helper method.
 */
using System;

namespace braraVio.Shared.Windows
{
    internal static class ThrowHelper
    {
        public static void ThrowInvalidOperationException() => throw new InvalidOperationException();
    }
}
