using System.ComponentModel.Composition;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using braraVio.ePost.Filing.Contexts;

namespace braraVio.ePost.Filing
{
    /// <summary>
    /// Die Ablage im Aufgabenbereich von Outlook: ein WinForms-Steuerelement, das die WPF-Ansicht
    /// der Ablage zeigt und ihr den Ablagekontext als DataContext gibt. Der Aufgabenbereich des
    /// Add-ins nimmt es auf, und der Dispatcher-Dienst des Add-ins ruft über sein Fenster den
    /// Oberflächenthread.
    /// </summary>
    [Export]
    public sealed class ArchivingControl : UserControl
    {
        private readonly UI.FilingView _filingView;

        [ImportingConstructor]
        public ArchivingControl(FilingContext filingContext)
        {
            _filingView = new UI.FilingView { DataContext = filingContext };
            Controls.Add(new ElementHost { Dock = DockStyle.Fill, Child = _filingView });
        }
    }
}
