using System;
using System.Threading.Tasks;

namespace braraVio.Common.Contracts.Messaging;

/// <summary>
/// Publishes messages to its observers (e.g. a message viewer), which subscribe to its events.
/// </summary>
public interface IMessageDispatcher
{
    /// <summary>
    /// Raised by <see cref="Clear"/>: the observers remove the messages they show.
    /// </summary>
    event EventHandler ClearObservers;

    /// <summary>
    /// Raised for each published message.
    /// </summary>
    event EventHandler<MessageUpdateEventArgs> UpdateObservers;

    void Clear(MessagePrecedence precedence = MessagePrecedence.None);

    void Publish(string messageText, MessagePrecedence precedence = MessagePrecedence.Information, bool retainMessage = false);

    Task PublishAsync(string messageText, MessagePrecedence precedence = MessagePrecedence.Information, bool retainMessage = false);
}
