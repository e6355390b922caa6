/*
 * Single call that makes sure the Syncfusion licence is registered.
 */
namespace braraVio.Tools.Pdf.Contracts.Services.Prerequisite;

public interface ISyncfusionInitializer
{
    void EnsureLicenseRegistered();
}
