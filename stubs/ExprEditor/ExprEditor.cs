// Stand-in for the CRM's expression editor (ProgId braraVio.ExprEditor), a COM component that is not
// in the repo: ShowDialog shows the expression in a plain text dialog titled with the caption and
// hands back the edited text when the dialog is closed with OK. The database and table that the
// real editor offers fields from are taken and not used; the callers pass False for the four options.
namespace braraVio.Interop.ExprEditor
{
    using System.Runtime.InteropServices;
    using System.Windows.Forms;

    [ProgId("braraVio.ExprEditor")]
    public class ExprEditor
    {
        public bool ShowDialog(int hWndParent, ref string expression, object database, object table, string caption,
            bool option1, bool option2, bool option3, bool option4)
        {
            using (var form = new Form { Text = caption, Width = 480, Height = 240, StartPosition = FormStartPosition.CenterParent })
            {
                var text = new TextBox { Multiline = true, Dock = DockStyle.Fill, Text = expression ?? "" };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Dock = DockStyle.Bottom };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Dock = DockStyle.Bottom };
                form.Controls.Add(text);
                form.Controls.Add(ok);
                form.Controls.Add(cancel);
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK)
                    return false;
                expression = text.Text;
                return true;
            }
        }
    }
}
