namespace braraVio.Metadata.Contracts
{
    /// <summary>
    /// The format of an <see cref="IOrgImage"/>.
    /// </summary>
    public enum ImageType
    {
        Undefined = 0,
        Bitmap = 1,
        BitMap = Bitmap,
        Gif = 2,
        Jpeg = 3,
        Icon = 4,
        Png = 5,
        Symbol = 6
    }
}
