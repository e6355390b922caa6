/*
 * Event data that carries a mutable list of account strings. The list starts empty and can be
 * filled with one value or with many.
 */
using System;
using System.Collections.Generic;

namespace braraVio.ePost.Contracts
{
    public sealed class AccountEventArgs : EventArgs
    {
        public AccountEventArgs()
        {
            Accounts = new List<string>();
        }

        public AccountEventArgs(string info) : this()
        {
            Accounts.Add(info);
        }

        /// <summary>
        /// A single string argument binds to the one-string constructor instead of this one; a null
        /// array passed here makes AddRange throw.
        /// </summary>
        public AccountEventArgs(params string[] infos) : this()
        {
            Accounts.AddRange(infos);
        }

        public List<string> Accounts { get; set; }
    }
}
