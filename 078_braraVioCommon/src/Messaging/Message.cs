using System;

using braraVio.Common.Contracts.Messaging;

namespace braraVio.Common.Messaging;

/// <summary>
/// A message to the user; created with a new Id at the current time.
/// </summary>
public class Message : IMessage
{
    public DateTime Created { get; set; } = DateTime.Now;

    public Guid Id { get; set; } = Guid.NewGuid();

    public string MessageText { get; set; } = string.Empty;

    public int MessageId { get; set; }

    public MessagePrecedence Precedence { get; set; }

    public bool RetainMessage { get; set; }

    public object Sender { get; set; } = null!;
}
