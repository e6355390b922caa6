using System;
using System.CodeDom.Compiler;
using System.Diagnostics.CodeAnalysis;

using braraVio.ePost.Contracts;

namespace braraVio.ePost.Filing.Contexts
{
    /// <summary>
    /// Bestimmt die gemeinsamen Attribute und Funktionalitäten aller Schritte im Arbeitsprozess
    /// der Ablage.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "It is a base class")]
    public abstract class SelectionStep : NotificationObject, IDisposable
    {
        /// <summary>
        /// Gibt an, ob das Objekt disposed wurde.
        /// </summary>
        private bool _disposed;

        /// <summary>
        /// Flag, welches angibt, ob das Objekt deaktiviert ist.
        /// </summary>
        private bool _isDisabled;

        /// <summary>
        /// Gibt an, ob der Schritt expandiert ist.
        /// </summary>
        private bool _isExpanded;

        /// <summary>
        /// Liefert eine neue Instanz der <see cref="SelectionStep"/> Klasse.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        protected SelectionStep()
        {
            // CanExecute always returns true, so RaiseCanExecuteChanged only prompts the view to
            // query it again without changing the result.
            ActivateCommand = new RelayCommand
            {
                CanExecuteCallback = p => true,
                ExecuteCallback = OnActivationChanged
            };
        }

        /// <summary>
        /// Holt oder setzt den nachfolgenden Schritt im Auswahlprozess.
        /// </summary>
        public SelectionStep Next { get; set; }

        /// <summary>
        /// Holt oder setzt den vorangehenden Schritt im Auswahlprozess.
        /// </summary>
        public SelectionStep Previous { get; set; }

        /// <summary>
        /// Schaltet den Expansionszustand des Schrittes um.
        /// </summary>
        /// <param name="argument">Das Argument des Kommandos.</param>
        private void OnActivationChanged(object argument)
        {
            // Each activation toggles expansion, so two clicks return the step to its former
            // state.
            IsExpanded = !IsExpanded;
        }

        /// <summary>
        /// Die Ansicht zum expandieren des schrittes
        /// </summary>
        public RelayCommand ActivateCommand { get; private set; }

        /// <summary>
        /// Aktualisiert die Activate-Ansicht
        /// </summary>
        private void RaiseCommandCanExecuteChanged()
        {
            ActivateCommand.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Wird aufgerufen, wenn der Wert zu IsDisabled verändert wird.
        /// </summary>
        protected virtual void OnIsDisabledChanged()
        {
        }

        /// <summary>
        /// Gibt an, ob der Schritt deaktiviert ist.
        /// </summary>
        public bool IsDisabled
        {
            get { return _isDisabled; }
            set
            {
                // Equal values return early, so neither the hook nor the notifications fire when
                // nothing changes.
                if (_isDisabled == value)
                {
                    return;
                }

                _isDisabled = value;
                // The hook runs before PropertyChanged, so overrides see the new value before any
                // bound view reacts.
                OnIsDisabledChanged();
                OnPropertyChanged(() => IsDisabled);
                RaiseCommandCanExecuteChanged();
            }
        }

        /// <summary>
        /// Gibt an, ob der Schritt expandiert ist.
        /// </summary>
        public bool IsExpanded
        {
            get { return _isExpanded; }
            set
            {
                if (_isExpanded == value)
                {
                    return;
                }

                _isExpanded = value;
                OnPropertyChanged(() => IsExpanded);
                RaiseCommandCanExecuteChanged();
            }
        }

        #region IDisposable Members

        /// <summary>
        /// Finalizes an instance of the <see cref="SelectionStep"/> class.
        /// </summary>
        ~SelectionStep()
        {
            // The finalizer passes false, so DisposeManaged is skipped and only DisposeNative runs
            // on that path.
            Dispose(false);
        }

        /// <summary>
        /// Führt anwendungsspezifische Aufgaben durch, die mit der Freigabe, der Zurückgabe
        /// oder dem Zurücksetzen von nicht verwalteten Ressourcen zusammenhängen.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            // Once disposed explicitly, the finalizer is skipped, so DisposeNative never runs
            // twice through it.
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose(bool disposing) führt anwendungsspezifische Aufgaben, beispielsweise das Freigeben,
        /// Zurückgeben oder Zurücksetzen nicht verwalteter Ressourcen, durch.
        /// </summary>
        /// <param name="disposing">Gibt an, ob verwaltete Ressourcen freigegeben oder zurückgegeben werden.</param>
        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls no-ops; it is set after cleanup, so an
            // exception in cleanup leaves it unset and a later call tries again.
            if (!_disposed)
            {
                if (disposing)
                {
                    DisposeManaged();
                }

                DisposeNative();
            }

            _disposed = true;
        }

        #endregion IDisposable Members

        /// <summary>
        /// Führt anwendungsspezifische Aufgaben durch, die mit der Freigabe, der Zurückgabe
        /// oder dem Zurücksetzen von verwalteten Ressourcen zusammenhängen.
        /// </summary>
        protected virtual void DisposeManaged()
        {
        }

        /// <summary>
        /// Gibt unmanaged ressourcen frei.
        /// </summary>
        protected virtual void DisposeNative()
        {
        }
    }
}
