using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;
using log4net;
using Microsoft.Practices.ServiceLocation;
using braraVio.ePost.Contracts;
using braraVio.ePost.Filing.Commands;
using braraVio.ePost.Filing.Models;
using braraVio.Interop.DbServer;
using braraVio.Interop.Extensions;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Modelliert die Gefundenen Ordnungsbegriffs Datensätze, mit welchen man weiter arbeitet.
    /// </summary>
    public sealed class RootSeletion : SelectionObject, IFocusable, ISelectionSource
    {
        /// <summary>
        /// Der Logger für diese Klasse
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Der Ordngungsbegriffsdatensatz.
        /// </summary>
        private readonly RecordInfo _record;

        /// <summary>
        /// Der übergeordnete Schritt.
        /// </summary>
        private readonly RootSelectionStep _rootSelectionStep;

        /// <summary>
        /// Die Datenhaltung.
        /// </summary>
        private readonly ISessionProvider _sessionProvider;

        /// <summary>
        /// Der Beschreibungstext des Stammdatenbaums.
        /// </summary>
        private string _rootItemExpression;

        /// <summary>
        /// Liefert eine neue Instanz der <see cref="T:RootSeletion"/> Klasse.
        /// </summary>
        /// <param name="record"></param>
        /// <param name="rootSelectionStep"></param>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        public RootSeletion(RecordInfo record, RootSelectionStep rootSelectionStep)
        {
            // The step's ContextFactory must already be set before matches are built, or this
            // constructor throws.
            _record = record;
            _rootSelectionStep = rootSelectionStep;
            _sessionProvider = rootSelectionStep.ContextFactory.SessionProvider;
            FocusRecordCommand = new FocusRecordCommand(this);
        }

        /// <summary>
        /// Holt oder setzt das Kommando \"FocusRecordCommand\".
        /// </summary>
        public FocusRecordCommand FocusRecordCommand { get; private set; }

        /// <summary>
        /// Holt den provider for the session.
        /// </summary>
        public ISessionProvider SessionProvider
        {
            get
            {
                // This resolves through the global service locator on every access rather than
                // using _sessionProvider, which RootItemExpression reads instead.
                return ServiceLocator.Current.GetInstance<ISessionProvider>();
            }
        }

        /// <summary>
        /// Löst Referenzen auf.
        /// </summary>
        public void Detach()
        {
            if (FocusRecordCommand != null)
            {
                FocusRecordCommand.Detach();
            }
        }

        /// <summary>
        /// Liefert einen Tooltip, der angeigt warum ein Mandantenstamm nicht selektiert werden kann.
        /// </summary>
        public string ToolTipText
        {
            get
            {
                string result;

                // When the record is visible, the tooltip shows its label; the cases below explain
                // why it cannot be selected.
                if (IsTenantMatching)
                {
                    result = ItemExpression;
                }
                else if (string.IsNullOrEmpty(_record.RecordOid))
                {
                    // A placeholder for an empty table has no OID and so no reason to display.
                    result = string.Empty;
                }
                else
                {
                    using (var pool = new ComReleasePool())
                    {
                        // The background session is used so that searching for the OID does not
                        // move the cursor of the table the user is viewing.
                        var tables = pool.Infuse(SessionProvider.BackgroundSession.Tables);
                        var table = pool.Infuse(tables[_record.TableName]);

                        var found = table.FindOid(_record.RecordOid, OrgDbNavEnum.orgDbFindFirst);
                        if (!found)
                        {
                            result = "Der Datensatz ist nicht mehr vorhanden.";
                        }
                        else
                        {
                            var tenants = pool.Infuse(table.Tenants);
                            // Joining yields an empty list text when the record lists no tenants.
                            var permittedTenants = string.Join(", ", tenants.OfType<Interop.DbServer.Tenant>()
                                .Select(t => pool.Infuse(t).get_DisplayName(OrgDbDisplayNameEnum.orgDbDisplayNameBoth)));
                            var message = string.Format(
                                "Dieser Datensatz ist für den aktiven Mandanten nicht sichtbar.{0}Berechtigte Mandanten: {1}",
                                Environment.NewLine,
                                permittedTenants);
                            result = message;
                        }
                    }
                }

                return result;
            }
        }

        /// <summary>
        /// Holt einen Wert, der angibt, ob der Datensatz im aktiven Mandanten ist.
        /// </summary>
        public bool IsTenantMatching
        {
            [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "AS RECORD OID DOES NOT WORK")]
            get
            {
                // Placeholders without an OID always count as matching, so empty tables stay
                // selectable.
                if (string.IsNullOrEmpty(_record.RecordOid))
                {
                    return true;
                }

                using (var pool = new ComReleasePool())
                {
                    // The foreground tenant is read and then released without being used; only the
                    // background session's active tenant decides the result.
                    var tables = pool.Infuse(SessionProvider.Session.Tables);
                    var tenant = pool.Infuse(tables.ActiveTenant);

                    // The variable now holds the background tables; the lookup below must use this
                    // session, not the foreground one.
                    tables = pool.Infuse(SessionProvider.BackgroundSession.Tables);
                    var backTenant = pool.Infuse(tables.ActiveTenant);

                    var table = pool.Infuse(tables[_record.TableName]);

                    var found = table.FindOid(_record.RecordOid, OrgDbNavEnum.orgDbFindFirst);
                    if (!found)
                    {
                        // A record that has been deleted counts as not matching, and ToolTipText
                        // then reports it as gone.
                        return false;
                    }

                    var tenants = pool.Infuse(table.Tenants);
                    var match = tenants.IsMember(backTenant);

                    return match;
                }
            }
        }

        /// <summary>
        /// Generiert den Beschreibungstext des Root-Eintrags, der für den MasterRecord kennzeichnend ist.
        /// </summary>
        /// <returns></returns>
        public string RootItemExpression
        {
            [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "AS RECORD OID DOES NOT WORK")]
            get
            {
                // The value is cached after the first lookup: the root record's label, or the empty
                // string when the table is already the root or the record is gone.
                if (_rootItemExpression == null)
                {
                    var provider = _rootSelectionStep.ContextFactory.StructuredTableProvider;
                    var tableInfo = provider.GetTable(_record.TableName);
                    var rootInfo = tableInfo.GetRoot();

                    // already master table
                    if (rootInfo.Name == tableInfo.Name)
                    {
                        // For a record already in the master table, an empty string means there is
                        // no separate root entry to show.
                        _rootItemExpression = string.Empty;
                        return _rootItemExpression;
                    }

                    var db = _sessionProvider.BackgroundSession;
                    using (var pool = new ComReleasePool())
                    {
                        var tables = pool.Infuse(db.Tables);
                        var table = pool.Infuse(tables[tableInfo.Name]);
                        var found = table.FindOid(_record.RecordOid, OrgDbNavEnum.orgDbFindFirst);

                        // locate root record
                        if (found)
                        {
                            // Finding the record has moved the master tables onto its masters.
                            var rootTable = pool.Infuse(tables[rootInfo.Name]);
                            _rootItemExpression = pool.Infuse(rootTable.GetRecordLabelPrq()).Evaluate() as string;
                        }
                        else
                        {
                            _rootItemExpression = string.Empty;
                        }
                    }
                }

                return _rootItemExpression;
            }
        }

        /// <summary>
        /// Holt den Namen der Ebene, in der der Treffer liegt.
        /// </summary>
        public string ItemName
        {
            get { return _record.ItemName; }
        }

        /// <summary>
        /// Holt die Textrepräsentation des Datensatzes.
        /// </summary>
        public string ItemExpression
        {
            get { return _record.ItemExpression; }
        }

        /// <summary>
        /// Gibt die den Datensatz zurück.
        /// </summary>
        public RecordInfo RecordInfo
        {
            get { return _record; }
        }

        /// <summary>
        /// Holt die Datenbanktabelle, in welche der Ordnungsbegriffsdatensatz gehört.
        /// </summary>
        public string TableName
        {
            get { return _record.TableName; }
        }

        /// <summary>
        /// Holt die Order Identifikation des Datensatzes.
        /// </summary>
        public string RecordOid
        {
            get { return _record.RecordOid; }
        }

        /// <summary>
        /// Wird aufgerufen, wenn die IsSelected-Eigenschaft verändert wird. Wenn das Objekt ausgewählt wird, setzt es
        /// <see cref="RootSelectionStep"/> auf dem RootSelection.
        /// </summary>
        protected override void OnSelectionChanged(EventArgs e)
        {
            base.OnSelectionChanged(e);

            if (IsSelected)
            {
                // Setting SelectedMatch rebuilds every step after the root selection, so selecting
                // an item discards the choices made below it.
                _rootSelectionStep.SelectedMatch = this;
            }
        }

        #region ISelectionSource Members

        /// <summary>
        /// Gibt den Schritt zurück, aus dem das Objekt als Auswahl hervorgegangen ist.
        /// </summary>
        public SelectionStep Source
        {
            get { return _rootSelectionStep; }
        }

        #endregion ISelectionSource Members

        #region IFocusable Members

        /// <summary>
        /// Gibt die Funktion zurück, die bestimmt, ob der Datensatz eingeblendet werden kann.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Exception thrown if SourceFile is null")]
        public Func<bool> CanFocusCallback
        {
            // Always true, so OnCanFocusChanged below depends only on whether handlers are
            // attached.
            get { return () => true; }
        }

        /// <summary>
        /// Tritt auf, wenn die Eigenschaft CanFocus verändert wird.
        /// </summary>
        public event EventHandler CanFocusChanged;

        /// <summary>
        /// Wird aufgerufen, wenn die eigenschaft CanFocus verändert wird.
        /// </summary>
        public void OnCanFocusChanged()
        {
            var focusTest = CanFocusCallback;
            var handlers = CanFocusChanged;
            if (focusTest != null && handlers != null)
            {
                handlers(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// The owner table
        /// </summary>
        public string FocusTable
        {
            get { return _record.TableName; }
        }

        #endregion IFocusable Members
    }
}
