using System;

namespace braraVio.Data.Entity.Contracts
{
    /// <summary>
    /// Rechte, die auf Berechtigungen verwendet werden können.
    /// </summary>
    [Flags]
    public enum PolicyAccessMode
    {
        /// <summary>
        /// Flags enum whose values are meant to be combined bitwise.
        /// </summary>
        None = 0,
        CanRead = 1,
        CanUpdate = 2,
        CanCreate = 4,
        CanDelete = 8,
        CanExecute = 16,
        /// <summary>
        /// CanModify is 3, which is CanRead (1) plus CanUpdate (2).
        /// </summary>
        CanModify = 3,
        /// <summary>
        /// All is 15, which is 1+2+4+8, so it does not include CanExecute (16).
        /// </summary>
        All = 15
    }
}
