/*
 * Levels of a published message, numbered 0 (None) to 4 (Critical).
 */
namespace braraVio.Common.Contracts.Messaging;

public enum MessagePrecedence
{
    None,
    Information,
    Warning,
    Error,
    Critical
}
