namespace braraVio.SqlExport.Gui.Controls
{
    /// <summary>
    ///     Shows the rules for the administrator's new password (the owner's PasswordErrorMessage).
    /// </summary>
    public partial class PasswordInfoBox
    {
        public PasswordInfoBox()
        {
            InitializeComponent();
        }
    }
}
