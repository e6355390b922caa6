namespace braraVio.Components.HTMLEMails.GUI
{
    /// <summary>
    /// The data context of an inspector window: the window and the mail it shows. The window's own
    /// bindings go to the window itself, so the presenter only hands both on.
    /// </summary>
    /// <typeparam name="TView">The window type.</typeparam>
    /// <typeparam name="TModel">The mail type.</typeparam>
    public class MailInspectorDialogPresenter<TView, TModel>
    {
        public MailInspectorDialogPresenter(TView view, TModel model)
        {
            View = view;
            Model = model;
        }

        public TView View { get; }

        public TModel Model { get; }
    }
}
