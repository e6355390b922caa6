// Stand-in for the COM add-in types of the Office core interop assembly (office.dll): the host's
// list of registered add-ins (Application.COMAddIns) and one add-in, whose Object is what the
// add-in hands out to other programs (it sets it in OnConnection). The host implements both.
using System.Collections;

namespace Microsoft.Office.Core
{
    public interface COMAddIns : IEnumerable
    {
        int Count { get; }

        /// <summary>The add-in with this ProgId (or at this 1-based position); an unknown one fails.</summary>
        COMAddIn Item(ref object Index);

        /// <summary>Reads the registered add-ins anew.</summary>
        void Update();
    }

    public interface COMAddIn
    {
        string Description { get; set; }
        string ProgId { get; }
        string Guid { get; }
        bool Connect { get; set; }
        object Object { get; set; }
    }
}
