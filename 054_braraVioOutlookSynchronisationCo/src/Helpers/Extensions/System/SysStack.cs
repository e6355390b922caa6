/*
 * Copies a stack twice because each copy reverses the order, so the clone pops in the original
 * order.
 */
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.System
{
    public static class SysStack
    {
        #region Methods

        public static Stack<T> Clone<T>(this Stack<T> stack) => new Stack<T>(new Stack<T>(stack));

        #endregion
    }
}
