using System;
using System.Diagnostics.CodeAnalysis;
using System.Reflection;

using log4net;

using braraVio.ePost.Filing.Models;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Kapselt einen Tabellenort für die Ablage, der zur Auswahl angeboten wird.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "The TableSelectionStep constructor does this validation.")]
    public sealed class TableSelection : SelectionObject, ISelectionSource
    {
        #region Attributes

        /// <summary>
        /// Die interne Logging-Instanz
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Die Informationen der Tabelle.
        /// </summary>
        private readonly TableInfo _table;

        /// <summary>
        /// Der auswählende Schritt.
        /// </summary>
        private readonly TableSelectionStep _tableSelectionStep;

        #endregion Attributes

        #region Constructors

        /// <summary>
        /// Liefert eine neue Instanz der <see cref="TableSelection"/> Klasse.
        /// </summary>
        /// <param name="tableSelectionStep"></param>
        /// <param name="table">Die Informationen der Tabelle</param>
        internal TableSelection(TableSelectionStep tableSelectionStep, TableInfo table)
        {
            // No null check here; the SuppressMessage on the class relies on TableSelectionStep to
            // validate these arguments.
            _tableSelectionStep = tableSelectionStep;
            _table = table;
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Holt die Informationen der Tabelle.
        /// </summary>
        public TableInfo Table
        {
            // All property getters dereference _table, so a null table only fails at first access.
            get { return _table; }
        }

        /// <summary>
        /// Holt den Namen des Datensatzes.
        /// </summary>
        public string ItemName
        {
            [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "The constructor validates the argument.")]
            get { return _table.ItemName; }
        }

        /// <summary>
        /// Holt den internen Namen für die Tabelle.
        /// </summary>
        public string TableName
        {
            [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "The constructor validates the argument.")]
            get { return _table.Name; }
        }

        /// <summary>
        /// Holt den Anzeigenamen der Tabelle.
        /// </summary>
        public string TableDisplayName
        {
            [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "The constructor validates the argument.")]
            get { return _table.DisplayName; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Wird aufgerufen, wenn sich der Wert der IsSelected eigenschaft verändert. Wenn das Objekt selektiert
        /// wird, setzt es sich als gewählten Ort im <see cref="TableSelectionStep"/>.
        /// </summary>
        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);

            // Deselection leaves SelectedLocation unchanged; only a newly selected item replaces
            // it.
            if (IsSelected)
            {
                // The step is told about the choice, so selection flows from this item to the
                // step, not the other way round.
                _tableSelectionStep.SelectedLocation = this;
            }
        }

        #endregion Methods

        #region ISelectionSource Members

        /// <summary>
        /// Gibt den Schritt zurück, aus dem das Objekt als Auswahl hervorgegangen ist.
        /// </summary>
        public SelectionStep Source
        {
            // Lets consumers tell which step produced this selection when several steps are shown
            // at once.
            get { return _tableSelectionStep; }
        }

        #endregion ISelectionSource Members
    }
}
