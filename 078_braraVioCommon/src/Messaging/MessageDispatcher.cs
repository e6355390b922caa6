/*
 * Publishes messages by raising its events synchronously on the calling thread, numbering each
 * message from a per-instance counter. Clear just raises ClearObservers.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

using braraVio.Common.Contracts.Messaging;

namespace braraVio.Common.Messaging;

/// <summary>
/// Hands each published message to the observers of <see cref="UpdateObservers"/>. Registered
/// once per container by ComponentFactory.
/// </summary>
public class MessageDispatcher : IMessageDispatcher
{
    /// <summary>
    /// Changed only through Interlocked, so concurrent Publish calls never share an id.
    /// </summary>
    private int _lastMessageId;

    public event EventHandler? ClearObservers;

    public event EventHandler<MessageUpdateEventArgs>? UpdateObservers;

    public void Clear(MessagePrecedence precedence = MessagePrecedence.None)
    {
        // With no subscribers this does nothing.
        ClearObservers?.Invoke(this, EventArgs.Empty);
    }

    public void Publish(string messageText, MessagePrecedence precedence = MessagePrecedence.Information, bool retainMessage = false)
    {
        // Message ids count up per dispatcher, starting at 1.
        Message message = new()
        {
            MessageId = Interlocked.Increment(ref _lastMessageId),
            MessageText = messageText,
            Precedence = precedence,
            RetainMessage = retainMessage,
            Sender = this
        };
        // Handlers run in subscription order; an exception in one skips the rest and reaches the
        // Publish caller.
        UpdateObservers?.Invoke(this, new MessageUpdateEventArgs(message));
    }

    public Task PublishAsync(string messageText, MessagePrecedence precedence = MessagePrecedence.Information, bool retainMessage = false)
    {
        // Handlers run on a thread-pool thread; a handler exception faults the returned task.
        return Task.Run(() => Publish(messageText, precedence, retainMessage));
    }
}
