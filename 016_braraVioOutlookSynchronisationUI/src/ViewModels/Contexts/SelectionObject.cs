namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
    #region Using Directives

    using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
    using braraVio.Outlook.Synchronisation.UIInfrastructure.Components;
	using System;
    #endregion

    /// <summary>
    /// Represents an implementation of the <see cref="ISelectionObject" /> interface.
    /// </summary>
    internal abstract class SelectionObject : NotifierOld, ISelectionObject
    {
        /// <summary>
        /// Holds the value to decide whether the selection is currently checked or not.
        /// </summary>
        private bool _isSelected;

        /// <inheritdoc />
        public event EventHandler SelectionChanged;

        /// <inheritdoc />
        public bool IsSelected
        {
            get
            {
                return _isSelected;
            }

            set
            {
                // Assigning the current value again raises neither PropertyChanged nor
                // SelectionChanged, so listeners only see real transitions.
                if (_isSelected == value)
                {
                    return;
                }

                _isSelected = value;
                // Property change is raised before SelectionChanged, so bound views are up to date
                // when selection handlers run.
                OnPropertyChanged(() => IsSelected);
                OnSelectionChanged(EventArgs.Empty);
            }
        }

        /// <summary>
        /// Triggers whenever the selection changes.
        /// </summary>
        ///
        /// <param name="e">
        /// Agreggated event arguments.
        /// </param>
        protected virtual void OnSelectionChanged(EventArgs e)
        {
            SelectionChanged?.Invoke(this, e);
        }
    }
}
