/*
 * Event data that carries a list of account strings. Each constructor first chains to the
 * parameterless one, so Accounts starts as an empty list before any names are added.
 */
using System;
using System.Collections.Generic;

namespace braraVio.Outlook.Synchronisation.Common.Events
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

        public AccountEventArgs(params string[] infos) : this()
        {
            Accounts.AddRange(infos);
        }

        public List<string> Accounts { get; set; }
    }
}
