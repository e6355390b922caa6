using System;

namespace braraVio.Common.Windows.Interactivity.InteractionRequest
{
    /// <summary>
    /// Lets a view model ask its view for an interaction (a message box): <see cref="Raise"/> hands the
    /// notification to whoever listens to <see cref="Raised"/>, the view.
    /// </summary>
    public class InteractionRequest<T> where T : INotification
    {
        public event EventHandler<InteractionRequestedEventArgs> Raised;

        public void Raise(T context) => Raised?.Invoke(this, new InteractionRequestedEventArgs(context));
    }

    public class InteractionRequestedEventArgs : EventArgs
    {
        public InteractionRequestedEventArgs(INotification context) => Context = context;

        public INotification Context { get; }
    }
}
