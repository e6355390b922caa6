// Stand-in for Syncfusion's WinForms SfComboBox (Syncfusion.SfListView.WinForms, commercial, not
// served): a plain Windows Forms combo box with data binding, selection and the list of checked
// items of the multi-selection mode; the style settings are kept. Also the enumerations and the
// localisation entry (SR) that the project uses.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using Syncfusion.WinForms.Core.Enums;
using Syncfusion.WinForms.ListView.Enums;

namespace Syncfusion.WinForms.Core.Enums
{
    public enum PopupRelativeAlignment { Bottom, Top, Center }
}

namespace Syncfusion.WinForms.ListView.Enums
{
    public enum ComboBoxMode { SingleSelection, MultiSelection }
    public enum DropDownStyle { DropDown, DropDownList }
}

namespace Syncfusion.WinForms.ListView
{
    public class SfComboBox : System.Windows.Forms.ComboBox, ISupportInitialize
    {
        public bool AllowSelectAll { get; set; }
        public ComboBoxMode ComboBoxMode { get; set; }
        public PopupRelativeAlignment DropDownPosition { get; set; }
        public string DelimiterChar { get; set; } = ",";
        public ComboBoxStyle Style { get; } = new ComboBoxStyle();

        // The items checked in the multi-selection mode.
        public List<object> CheckedItems { get; } = new List<object>();

        public new DropDownStyle DropDownStyle
        {
            get => base.DropDownStyle == System.Windows.Forms.ComboBoxStyle.DropDownList ? DropDownStyle.DropDownList : DropDownStyle.DropDown;
            set => base.DropDownStyle = value == DropDownStyle.DropDownList ? System.Windows.Forms.ComboBoxStyle.DropDownList : System.Windows.Forms.ComboBoxStyle.DropDown;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class ComboBoxStyle
    {
        public DropDownStyleInfo DropDownStyle { get; } = new DropDownStyleInfo();
        public TokenStyleInfo TokenStyle { get; } = new TokenStyleInfo();
    }

    public class DropDownStyleInfo
    {
        public Color BorderColor { get; set; }
    }

    public class TokenStyleInfo
    {
        public Color CloseButtonBackColor { get; set; }
        public Font Font { get; set; }
    }

    // Syncfusion's localisation: the control's texts are looked up in the named resources of the assembly.
    public static class SR
    {
        public static Assembly ResourceAssembly { get; private set; }
        public static string ResourceName { get; private set; }

        public static void SetResources(Assembly assembly, string resourceName)
        {
            ResourceAssembly = assembly;
            ResourceName = resourceName;
        }
    }
}
