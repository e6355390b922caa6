/*
 * Lists the SMS kinds a caller can choose, each with an explicit numeric value.
 */
namespace braraVio.CRM.ConfidenceCenter
{
    public enum SmsType
    {
        BudgetSms = 256,
        SofortSms = 512,
    }
}
