// Part of the xsp4 stand-in: a radio group that posts nothing, as IIS's ASP.NET takes it. Mono's RadioButton
// validates its group's posted value even when no button of the group is checked and nothing is posted, and no
// button registered that: the next postback of a page showing such a group (076's radio buttons of a record
// without a value, of a new record) answered "Invalid postback or callback argument". IIS's ASP.NET validates
// only a posted value that names the button. SiteHost registers the module before the site starts.
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace WebHost
{
    public class RadioGroupModule : IHttpModule
    {
        public void Init(HttpApplication application)
        {
            application.PreRequestHandlerExecute += (sender, e) =>
            {
                if (((HttpApplication)sender).Context.Handler is Page page)
                    page.PreRenderComplete += (s, a) => page.Form?.Controls.Add(new EmptyGroups());
            };
        }

        public void Dispose()
        {
        }

        /// <summary>Rendered last in the form: registers "nothing posted" for the group of each radio button of the page.</summary>
        private class EmptyGroups : Control
        {
            protected override void Render(HtmlTextWriter writer)
            {
                foreach (var button in Descendants(Page).OfType<RadioButton>())
                {
                    // The group's posted name, as Mono's RadioButton renders it.
                    var prefix = button.UniqueID.Substring(0, button.UniqueID.LastIndexOf(IdSeparator) + 1);
                    Page.ClientScript.RegisterForEventValidation(string.IsNullOrEmpty(button.GroupName) ? button.UniqueID : prefix + button.GroupName, null);
                }
            }

            private static IEnumerable<Control> Descendants(Control control) => control.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(Descendants(c)));
        }
    }
}
