namespace braraVio.Common.Windows.Interactivity.InteractionRequest
{
    /// <summary>A message that a view model hands to its view through an InteractionRequest.</summary>
    public interface INotification
    {
        string Title { get; set; }

        object Content { get; set; }
    }
}
