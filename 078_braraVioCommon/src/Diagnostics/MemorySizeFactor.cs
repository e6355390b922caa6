namespace braraVio.Common.Diagnostics;

/// <summary>
/// Units of a memory size: decimal (KB = 10^3) and binary (KiB = 2^10) prefixes; the factors are
/// in <see cref="ProcessHelper.DimensionFactors"/>.
/// </summary>
public enum MemorySizeFactor
{
    B,
    Byte,
    KiB,
    KB,
    MiB,
    MB,
    GiB,
    GB,
    TiB,
    TB,
    PiB,
    PB,
    EiB,
    EB,
    ZiB,
    YiB
}
