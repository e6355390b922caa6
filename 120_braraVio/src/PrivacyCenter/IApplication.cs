/*
 * Declares a COM interface whose one method receives an Application object to show the privacy
 * center.
 */
namespace braraVio.PrivacyCenter
{
    using braraVio.Interop.Data;
    using System.Runtime.InteropServices;
    

    [Guid("B8F181B5-0B7A-40E6-9264-203FA80B6F7D")]
    public interface IApplication
    {
        [DispId(1)]
        void ShowPrivacyCenter(Interop.Data.Application application);
    }
}
