/*
 * Names the two outcomes a dialog button can report.
 */
namespace braraVio.DMS_DirectScanWPF.Enums
{
    public enum DialogButtonResultEnum
    {
        OK,
        Abbrechen
    }
}
