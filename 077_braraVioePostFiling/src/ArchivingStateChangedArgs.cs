/*
 * Carries one archiving state change: the new state, collected errors and warnings, and the
 * assigned record oid and destination table.
 */
using System;
using System.Collections.Generic;
using braraVio.ePost;

namespace braraVio.ePost.Filing
{
	public sealed class ArchivingStateChangedArgs
	{
		public ArchivingStateChangedArgs()
		{
			// The list starts empty so callers can add errors or warnings without checking for
			// null first.
			ErrorsAndWarnings = new List<Exception>();
		}

		public ArchivingState State { get; set; }

		public IList<Exception> ErrorsAndWarnings { get; set; }

		public string AssignedRecordOid { get; set; }

		public string DestinationTable { get; set; }
	}
}
