namespace braraVio.Common.Windows.Interactivity.InteractionRequest
{
    /// <summary>A notification that the user answers; the view sets Confirmed.</summary>
    public interface IConfirmation : INotification
    {
        bool Confirmed { get; set; }
    }
}
