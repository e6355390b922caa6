/*
 * Placeholder shown for a field that failed to load, carrying a custom title and, optionally, the
 * exception behind it.
 */
using System;

namespace braraVio.Preview.ViewModels
{
    public class ErrorViewModel : EmptyFieldViewModel
    {
        private readonly Exception _exception;

        private readonly string _customMessage = string.Empty;
        #region constructor
        public ErrorViewModel(TableChangedWrapper relay, string cstmMesage) : base(relay) => _customMessage = cstmMesage;

        public ErrorViewModel(TableChangedWrapper table, string cstmFieldName, Exception ex) : this(table, cstmFieldName) => this._exception = ex;
        #endregion

        public override string FieldName
        {
            get
            {
                // Blank or whitespace text falls back to the fixed caption "Fehler".
                return string.IsNullOrWhiteSpace(_customMessage) ? "Fehler" : _customMessage;
            }
        }
        public Exception CurrentException
        {
            get
            {
                return this._exception;
            }
        }
        /// <summary>
        /// Calls ToString on the stored exception, so it needs the three-argument constructor;
        /// ExceptionOccurred tells whether one is held.
        /// </summary>
        public string DisplayException => _exception.ToString();

        public bool ExceptionOccurred => _exception != null;
    }
}
