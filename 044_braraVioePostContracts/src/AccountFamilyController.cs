/*
 * Holds a settable callback that takes an IAccountInfo.
 */
using System;

namespace braraVio.ePost.Contracts
{
    public sealed class AccountFamilyController
    {
        public Action<IAccountInfo> LoadAccountCallback { get; set; }
    }
}
