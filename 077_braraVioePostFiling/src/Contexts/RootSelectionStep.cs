using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Reflection;
using log4net;
using braraVio.ePost.Filing.Commands;
using braraVio.ePost.Filing.Models;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Bezeichnet den Schritt im Arbeitsablauf bei Ablage und Verteilung, bei dem die zur Ablage passenden Ordnungsbegriff-Datensätze gefunden und zur Auswahl gestellt werden.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "It is the base class")]
    public class RootSelectionStep : SelectionStep, IFocusable
    {
        /// <summary>
        /// Der Logger für diese Klasse
        /// </summary>
        private static readonly ILog Log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Die Sammlung der zuvor identifizierten Einstiegspunkte.
        /// </summary>
        private readonly IEnumerable<RecordInfo> _records;

        /// <summary>
        /// Die Liste der identifizierten Einstiegspunkte.
        /// </summary>
        private readonly ObservableCollection<RootSeletion> _matches;

        /// <summary>
        /// Der gewählte Eintrag.
        /// </summary>
        private RootSeletion _selectedMatch;

        /// <summary>
        /// Liefert eine neue Instanz der <see cref="T:RootSelectionStep"/> Klasse.
        /// </summary>
        /// <param name="records">
        /// Die am Anfang durchzuführenden Übereinstimmung.
        /// </param>
        public RootSelectionStep(IEnumerable<RecordInfo> records)
        {
            // The sequence is enumerated again on each GenerateMatches call, so a lazy query is
            // evaluated again on every refresh.
            _records = records;
            _matches = new ObservableCollection<RootSeletion>();
            // Every add or clear raises HasMatches, so a refresh notifies the view once for the
            // clear and once for each added item.
            _matches.CollectionChanged += OnMatchesCollectionChanged;
            FocusRecordCommand = new FocusRecordCommand(this);
        }

        /// <summary>
        /// Gibt die Fabrik zurück, die Arbeitsschritte erzeugt, oder setzt dieselbe.
        /// </summary>
        public ContextFactory ContextFactory { get; set; }

        /// <summary>
        /// Gibt die Sammlung der Arbeitsschritte zurück, in welcher der Arbeitsablauf stattfindet, oder setzt dieselbe.
        /// </summary>
        public IStepComposer ClassicView { get; set; }

        /// <summary>
        /// Holt oder setzt das Kommando\"FocusRecordCommand\".
        /// </summary>
        public FocusRecordCommand FocusRecordCommand { get; private set; }

        /// <summary>
        /// Gibt einen Wert zurück, der angibt, ob Einträge in der Übereinstimmungsliste enthalten sind.
        /// </summary>
        public bool HasMatches
        {
            get { return _matches.Any(); }
        }

        /// <summary>
        /// Führt anwendungsspezifische Aufgaben durch, die mit der Freigabe, der Zurückgabe
        /// oder dem Zurücksetzen von verwalteten Ressourcen zusammenhängen.
        /// </summary>
        protected override void DisposeManaged()
        {
            base.DisposeManaged();

            try
            {
                if (Matches != null)
                {
                    // Commands on the matches are detached so they stop holding references to this
                    // step; exceptions are logged, not rethrown, so disposal still completes.
                    Matches.ForEach(x => x.Detach());
                }

                if (FocusRecordCommand != null)
                {
                    FocusRecordCommand.Detach();
                }
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        /// Wird aufgerufen, wenn das Objekt erzeugt wird.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Fault barrier for COM")]
        public virtual void OnCreated()
        {
            try
            {
                // Opening the step as the first step drops any links, and expansion shows the
                // matches at once.
                Previous = null;
                Next = null;
                IsExpanded = true;
                // A failing GenerateMatches is logged and leaves the list empty instead of
                // aborting creation.
                _matches.AddRange(GenerateMatches());
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        /// <summary>
        /// Wird aufgerufen, wenn die MatchesCollection-Eigenschaft des objekts verändert wird.
        /// </summary>
        private void OnMatchesCollectionChanged(object sender, EventArgs e)
        {
            OnPropertyChanged(() => HasMatches);
        }

        #region Methods

        /// <summary>
        /// Setzt den Schritt zurück in den Startzustand.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Fault barrier for COM")]
        public void Reset()
        {
            try
            {
                // Dependent steps are removed before the refresh, since they were built from a
                // match that may no longer exist.
                ClassicView.RemoveStepsAfter(this);
                RefreshMatches();
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        #endregion Methods

        #region Event Handling

        /// <summary>
        /// Tritt auf, wenn sich der Wert der Eigenschaft <see cref="SelectedMatch"/> ändert.
        /// </summary>
        public event EventHandler SelectedMatchChanged;

        /// <summary>
        /// Wird aufgerufen, wenn der Wert der SelectedMatch Eigenschaft verändert wird.
        /// </summary>
        private void OnSelectedMatchChanged()
        {
            var handlers = SelectedMatchChanged;
            if (handlers != null)
            {
                // Listeners run outside the try, so an exception here skips rebuilding the
                // following steps; the caller in SelectedMatch logs it.
                handlers(this, EventArgs.Empty);
            }

            try
            {
                OnCanFocusChanged();

                // Steps after this one are removed first, so there is never more than one location
                // step after a root selection.
                ClassicView.RemoveStepsAfter(this);

                var locationStep = ContextFactory.CreateLocationSelector(this);
                ClassicView.Steps.Add(locationStep);
                // The step is added to the composer before Initialize, so it is already in Steps
                // when it initializes.
                locationStep.Initialize();
                Next = locationStep;
            }
            catch (Exception ex)
            {
                Log.Error(ex.Message, ex);
            }
        }

        #endregion Event Handling

        #region Match Handling

        /// <summary>
        /// Gibt eine Liste von Übereinstimmungen zurück, die dem Benutzer zur Auswahl überlassen werden.
        /// </summary>
        public IList<RootSeletion> Matches
        {
            get { return _matches; }
        }

        /// <summary>
        /// Gibt die Fundstellensammlung zurück, die auf der Grundlage der Bezugsdatensätze erstellt wird.
        /// </summary>
        /// <returns>Eine Auflistungsinstanz.</returns>
        protected virtual IList<RootSeletion> GenerateMatches()
        {
            var matches = _records.Select(x => new RootSeletion(x, this)).ToList();
            // The base wraps the list in an ObservableCollection; callers only use it as an IList
            // to copy from.
            return new ObservableCollection<RootSeletion>(matches);
        }

        /// <summary>
        /// Aktualisiert die Auswahlansicht der Einstiegspunkte.
        /// </summary>
        protected void RefreshMatches()
        {
            // SelectedMatch is not cleared, so it can keep pointing at an item that is no longer
            // in the list.
            _matches.Clear();
            _matches.AddRange(GenerateMatches());
        }

        /// <summary>
        /// Holt die Tabelle des gewählten Eintrags.
        /// </summary>
        public string SelectedMatchTable
        {
            get { return SelectedMatch == null ? string.Empty : SelectedMatch.TableName; }
        }

        /// <summary>
        /// Holt den Prefix des beschriftenden Textes des gewählten Eintrags.
        /// </summary>
        public string SelectedMatchPrefix
        {
            get { return SelectedMatch == null ? string.Empty : "Fundstelle: "; }
        }

        /// <summary>
        /// Holt den beschriftenden Text des gewählten Eintrags.
        /// </summary>
        public string SelectedMatchText
        {
            get { return SelectedMatch == null ? "Fundstelle auswählen ..." : SelectedMatch.ItemExpression; }
        }

        /// <summary>
        /// Holt oder setzt den gewählten Eintrag.
        /// </summary>
        public RootSeletion SelectedMatch
        {
            get { return _selectedMatch; }
            set
            {
                // Reference equality: selecting the same match again does not rebuild the
                // following steps.
                if (_selectedMatch == value)
                {
                    return;
                }

                _selectedMatch = value;
                OnPropertyChanged(() => SelectedMatch);
                OnPropertyChanged(() => SelectedMatchTable);
                OnPropertyChanged(() => SelectedMatchText);
                OnPropertyChanged(() => SelectedMatchPrefix);

                try
                {
                    OnSelectedMatchChanged();
                }
                catch (Exception ex)
                {
                    Log.Error(ex.Message, ex);
                }
            }
        }

        #endregion Match Handling

        #region Work with the matching record

        /// <summary>
        /// Gibt die Funktion zurück, die bestimmt, ob der ausgewählte Datensatz eingeblendet werden kann.
        /// </summary>
        public Func<bool> CanFocusCallback
        {
            get
            {
                return () => this.SelectedMatch != null;
            }
        }

        /// <summary>
        /// Tritt auf, wenn die Eigenschaft CanFocus verändert wird.
        /// </summary>
        public event EventHandler CanFocusChanged;

        /// <summary>
        /// Wird aufgerufen, wenn die eigenschaft CanFocus verändert wird.
        /// </summary>
        private void OnCanFocusChanged()
        {
            var handlers = CanFocusChanged;
            if (handlers != null)
            {
                handlers(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Holen den record oid
        /// </summary>
        public string RecordOid
        {
            // Throws NullReferenceException when nothing is selected; callers should check
            // CanFocusCallback first.
            get { return this.SelectedMatch.RecordOid; }
        }

        /// <summary>
        /// The owner table
        /// </summary>
        public string FocusTable
        {
            get { return this.SelectedMatch.TableName; }
        }

        #endregion Work with the matching record
    }
}
