/*
 * Exception types for data-access failures, each with a fixed or formatted message.
 * NoOpenDatabaseException, UnknownFieldException and UnknownTableException derive from
 * BraraVioDataException, while the two session exceptions derive from Exception directly, so a
 * catch on BraraVioDataException does not see them.
 */
namespace braraVio.OrgDataFacade.Public.Diagnostics
{
	using System;
	using braraVio.Common.Diagnostics;

    public class NoOpenDatabaseException : BraraVioDataException
    {
        public NoOpenDatabaseException() : base("No open braraVio database!")
        {
        }
    }

    public class BraraVioDataException : BraraVioException
    {
        public BraraVioDataException() : base("FAILED! The data operation failed")
        {
        }

        public BraraVioDataException(string message) : base(message)
        {
        }

        public BraraVioDataException(Exception innerException) : base("FAILED! The data operation failed", innerException)
        {
        }
        
        public BraraVioDataException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }

    public class SessionCountExceededException : Exception
    {
        public SessionCountExceededException() : base("Session count exceeded the amount of configured/granted licenses!")
        {
        }
    }

    public class SessionExpiredException : Exception
    {
        public SessionExpiredException() : base("The session has expired!")
        {
        }
    }

    public class UnknownFieldException : BraraVioDataException
    {
        /// <summary>
        /// Set only by the constructors; the name also goes into the message, e.g. ("Zip", "bad
        /// case") gives "Unknown field: 'Zip'; bad case".
        /// </summary>
        public string Fieldname { get; private set; }

        public UnknownFieldException(string fieldname) : base($"Unknown field: '{fieldname}'.")
        {
            Fieldname = fieldname;
        }

        public UnknownFieldException(string fieldname, string message)
            : base($"Unknown field: '{fieldname}'; {message}")
        {
            Fieldname = fieldname;
        }
    }

    public class UnknownTableException : BraraVioDataException
    {
        /// <summary>
        /// Unlike Fieldname, this has a public setter.
        /// </summary>
        public string Tablename { get; set; }

        public UnknownTableException(string tablename) : base($"Unknown table: '{tablename}'.")
        {
            Tablename = tablename;
        }

        /// <summary>
        /// The message is used exactly as given; the table name is kept only in Tablename.
        /// </summary>
        public UnknownTableException(string tablename, string message) : base(message)
        {
            Tablename = tablename;
        }

        /// <summary>
        /// Delegates to the three-argument constructor with a null message, so the table name does
        /// not appear in any message.
        /// </summary>
        public UnknownTableException(string tablename, Exception innerException): this(tablename, null, innerException)
        {
        }

        public UnknownTableException(string tablename, string message, Exception innerExcepton) : base(message, innerExcepton)
        {
            Tablename = tablename;
        }
    }
}
