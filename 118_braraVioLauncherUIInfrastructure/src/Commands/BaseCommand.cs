using System;
using System.Windows.Input;


namespace braraVio.Launcher.UIInfrastructure.Commands
{
    using Contracts = braraVio.Launcher.Contracts.UIInfrastructure.Commands;
    /// <summary>
    /// Command base that routes ICommand calls through replaceable callbacks, defaulting in
    /// subclasses to their own subscriber methods.
    /// </summary>
    internal abstract class BaseCommand : Contracts.IBaseCommand
    {
        #region Private member data

        private Action<object?> _executeCallback;
        private Predicate<object?> _canExecuteCallback;

        #endregion

        /// <summary>
        /// Subclasses supply the availability rule and the action; their constructors wire these
        /// into the callbacks.
        /// </summary>
        protected abstract bool CanExecuteSubscriber(object? parameter);
        protected abstract void ExecuteSubscriber(object? parameter);

        public virtual Action<object?> ExecuteCallback
        {
            get => _executeCallback;
            set
            {
                // Assigning the same delegate raises no event; a new delegate raises
                // CanExecuteChanged since availability may differ.
                if (_executeCallback == value)
                    return;
                _executeCallback = value;
                OnCanExecuteChanged();
            }
        }

        public virtual Predicate<object?> CanExecuteCallback
        {
            get => _canExecuteCallback;
            set
            {
                if (_canExecuteCallback == value)
                    return;
                _canExecuteCallback = value;
                OnCanExecuteChanged();
            }
        }

        /// <summary>
        /// Definiert die Methode, die bestimmt, ob ein Befehl in seinem aktuellen Zustand ausgeführt werden kann.
        /// </summary>
        /// <param name="parameter">
        /// Hierbei handelt es sich eventuell um die Daten, die vom Ziel an diesen Befehl übergeben werden.
        /// Ist dieser Befehl nicht von einer UI-Ansicht aufgerufen, so ist es null.
        /// </param>
        /// <returns>
        /// Vom Typ <see cref="bool"/>.
        ///
        /// true,  wenn die Command_Action dieses Command_Interface ausgeführt werden kann;
        /// andernfalls false.
        /// </returns>
        public bool CanExecute(object? parameter) => _canExecuteCallback.Invoke(parameter);

        /// <summary>
        /// Definiert die Methode, die aufgerufen werden soll, wenn der Befehl aufgerufen wird.
        /// </summary>
        /// <param name="parameter">
        /// Hierbei handelt es sich eventuell um die Daten, die vom Ziel an diesen Befehl übergeben werden.
        /// Ist dieser Befehl nicht von einer UI-Ansicht aufgerufen, so ist es null.
        /// </param>
        public void Execute(object? parameter) => _executeCallback.Invoke(parameter);

        /// <summary>
        /// Tritt ein, wenn Änderungen die automatische Ausführung des Befehls beeinflussen.
        /// </summary>
        /// <returns cref="EventHandler">
        /// sender ist dieses Objekt vom Typ <see cref="ICommand" />, und das Ereignis verfügt über ein Nullargument.
        /// </returns>
        public event EventHandler? CanExecuteChanged;

        /// <summary>
        /// Erzwingt die Auflösung des Events für den Befehl, der aktualisiert werden soll.
        /// </summary>
        public virtual void OnCanExecuteChanged() => CanExecuteChanged?.Invoke(this, EventArgs.Empty);
    }
}
