/*
 * View model for a warning entry: it passes the relay to EmptyFieldViewModel, shows the localized
 * warning label as its field name and exposes the given message.
 */
using braraVio.Preview.Resources.Localization;
using System;

namespace braraVio.Preview.ViewModels
{
    public class WarningViewModel : EmptyFieldViewModel
    {
        private readonly String _warningMessage;
        private TableChangedWrapper _relay;

        public WarningViewModel(TableChangedWrapper relay, string warningMessage) : base(relay)
        {
            _relay = relay;
            _warningMessage = warningMessage;
        }

        public override String FieldName
        {
            get
            {
                return Strings.TypeOfWarning;
            }
        }

        public String WarningMessage
        {
            get
            {
                // A null or whitespace-only message is returned as an empty string.
                if (String.IsNullOrWhiteSpace(_warningMessage))
                {
                    return string.Empty;
                }
                return _warningMessage;
            }
        }
    }
}
