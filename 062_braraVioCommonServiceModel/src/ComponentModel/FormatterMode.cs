namespace braraVio.Common.ServiceModel.ComponentModel
{
    /// <summary>
    /// Specify the formatter mode to be used in the message
    /// creation.
    /// </summary>
    public enum FormatterMode
    {
        Binary = 0x00,
        JSON   = 0x01,
        Massive = Binary
    }
}
