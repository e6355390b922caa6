// Stand-in for WPF's ElementHost (WindowsFormsIntegration): a WinForms control that holds a WPF
// element; without WPF it shows nothing of it.
namespace System.Windows.Forms.Integration
{
    public class ElementHost : Control
    {
        public UIElement Child { get; set; }
    }
}
