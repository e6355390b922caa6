using System;

namespace braraVio.Common.Contracts.Messaging;

/// <summary>
/// A message published through an <see cref="IMessageDispatcher"/> to be shown to the user.
/// </summary>
public interface IMessage
{
    DateTime Created { get; }

    Guid Id { get; }

    string MessageText { get; }

    int MessageId { get; }

    MessagePrecedence Precedence { get; }

    /// <summary>
    /// True when the message should stay until the user releases it.
    /// </summary>
    bool RetainMessage { get; }

    object Sender { get; }
}
