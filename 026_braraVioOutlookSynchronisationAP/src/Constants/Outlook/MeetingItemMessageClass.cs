/*
 * Outlook message classes of meeting items: requests, cancellations and the three kinds of
 * response.
 */
namespace braraVio.Outlook.Synchronisation.API.Constants.Outlook
{
    public class MeetingItemMessageClass
    {
        public const string Canceled = "IPM.Schedule.Meeting.Canceled";
        public const string Request  = "IPM.Schedule.Meeting.Request";
        public const string Declined = "IPM.Schedule.Meeting.Resp.Neg";
        public const string Accepted = "IPM.Schedule.Meeting.Resp.Pos";
        public const string Tentative = "IPM.Schedule.Meeting.Resp.Tent";

        /// <summary>
        /// Lists every class above, so a membership check covers all meeting messages; any new
        /// class must be added here too.
        /// </summary>
        public static readonly string[] AllMeetings = new string[]
        {
            Canceled,
            Request,
            Declined,
            Accepted,
            Tentative
        };
    }
}
