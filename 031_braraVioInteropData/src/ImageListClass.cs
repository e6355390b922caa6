// The member of the ImageList coclass that _ImageList adds (Collections.cs).
namespace braraVio.Interop.Data
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    public partial class ImageListClass
    {
        [DispId(1610743808)]
        public virtual extern string Name { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
