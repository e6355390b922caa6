using System;

namespace braraVio.Common.Contracts.Messaging;

/// <summary>
/// Carries a newly published message to the observers of <see cref="IMessageDispatcher.UpdateObservers"/>.
/// </summary>
public class MessageUpdateEventArgs : EventArgs
{
    public IMessage Message { get; }

    public MessageUpdateEventArgs(IMessage message)
    {
        Message = message;
    }
}
