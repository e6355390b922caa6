/*
 * A plain settable implementation of IConfirmation holding the title, the content and the user's
 * answer.
 */
namespace braraVio.Common.Windows.Interactivity.InteractionRequest
{
    public class DefaultConfirmation : IConfirmation
    {
        public string Title { get; set; }

        public object Content { get; set; }

        public bool Confirmed { get; set; }
    }
}
