/*
 * Start/end date pair, serialized through its two data members, whose bounds are fixed at
 * construction.
 */
using System;
using braraVio.OrgDataFacade.ComponentModel;
using System.Runtime.Serialization;

namespace braraVio.OrgDataFacade.Model
{
    [DataContract]
    public class DateFilter : IDateFilter
    {
        /// <summary>
        /// Both sentinels must be absent: (MinValue, someEnd) or (someStart, MaxValue) counts as
        /// disabled.
        /// </summary>
        public bool IsEnabled
        {
            get { return Start != DateTime.MinValue && End != DateTime.MaxValue; }
        }

        [DataMember]
        public DateTime End { get; private set; }

        [DataMember]
        public DateTime Start { get; private set; }

        public DateFilter(DateTime start, DateTime end)
        {
            this.Start = start;
            this.End = end;
        }
    }
}
