// Stand-in for the ribbon types of the Office core interop assembly (office.dll): the interface an
// add-in implements to hand its ribbon XML to the host, the ribbon that the host hands back in the
// onLoad callback, and the control that the host passes to the callbacks. The host (an Office
// program's stand-in) implements IRibbonUI and IRibbonControl.
namespace Microsoft.Office.Core
{
    public interface IRibbonExtensibility
    {
        /// <summary>The customUI XML of the ribbon with this ID.</summary>
        string GetCustomUI(string RibbonID);
    }

    public interface IRibbonUI
    {
        /// <summary>Asks the host to call the callbacks of all the add-in's controls again.</summary>
        void Invalidate();

        /// <summary>Asks the host to call the callbacks of one control again.</summary>
        void InvalidateControl(string ControlID);
    }

    public interface IRibbonControl
    {
        string Id { get; }
        object Context { get; }
        string Tag { get; }
    }
}
