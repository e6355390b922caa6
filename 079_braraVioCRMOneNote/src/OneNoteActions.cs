/*
 * Lets the user pick a OneNote section through OneNote's quick-filing dialog and optionally
 * remember that choice. The constructor picks labels for a record card or an activity, then
 * immediately opens the dialog with this object as the callback. When the dialog closes,
 * OnDialogClosed stores the chosen item in SelectedItem. It writes the item to the user setting
 * for the current window type, or clears that setting, saves the settings and raises
 * SectionSelected. A caller reads SelectedItem from inside that event.
 */
using Microsoft.Office.Interop.OneNote;
using braraVio.CRM.OneNote.Resources.Localization;
using System;

namespace braraVio.CRM.OneNote
{
    public class OneNoteActions : IQuickFilingDialogCallback
    {
        public bool IsInitialized = false;
        public event EventHandler<EventArgs> SectionSelected;
        /// <summary>
        /// Static, so every instance shares the most recently opened dialog; OnDialogClosed uses
        /// the dialog passed to it, which shadows this field.
        /// </summary>
        private static IQuickFilingDialog qfDialog;


        private string _strTitle;
        private string _strDescription;
        private string _strCheckboxText;

        private Application _onApp;
        private IntPtr _optionsWindowHandle;

        public enum WindowTypeEnum
        {
            RecordCard,
            Activity
        }

        public OneNoteActions(Application onApp, IntPtr optionsWindowHandle, WindowTypeEnum windowType)
        {
            _onApp = onApp;
            _optionsWindowHandle = optionsWindowHandle;
            this.WindowType = windowType;

            // The labels must be set before OpenQuickFilingDialog runs, because that method copies
            // them into the dialog.
            if (windowType == WindowTypeEnum.Activity)
            {
                _strTitle = Strings.Label_StorageLocation;
                _strDescription = Strings.Label_SelectSection;
                _strCheckboxText = Strings.Label_SendToSameLocation;
            }
            else if (windowType == WindowTypeEnum.RecordCard)
            {
                _strTitle = Strings.Label_StorageLocationRc;
                _strDescription = Strings.Label_SelectSectionRc;
                _strCheckboxText = Strings.Label_SendToSameLocationRc;
            }

            // Opening happens in the constructor, so creating an instance is what shows the
            // dialog.
            OpenQuickFilingDialog();
        }

        public WindowTypeEnum WindowType { get; private set; }

        public string SelectedItem { get; private set; }

        void OpenQuickFilingDialog()
        {
            qfDialog = _onApp.QuickFiling(); // QuickFiling

            qfDialog.Title = _strTitle;
            qfDialog.Description = _strDescription;
            qfDialog.SetRecentResults(RecentResultType.rrtFiling, true, true, true);
            // Limits the tree to sections, so the chosen item is a section.
            qfDialog.TreeDepth = HierarchyElement.heSections;
            qfDialog.CheckboxText = _strCheckboxText;
            qfDialog.CheckboxState = true;
            qfDialog.AddButton("OK", HierarchyElement.heSections, HierarchyElement.heSections, false);
            // IntPtr has no direct conversion to ulong, so the handle is converted through long.
            qfDialog.ParentWindowHandle = (ulong)(long)_optionsWindowHandle; //IMPORTANT - Needed to place the window correctly on top of the configuration window!
            // Passes this object as the callback, so the result arrives in OnDialogClosed instead
            // of being returned from Run.
            qfDialog.Run(this);

        }

        #region IQuickFilingDialogCallback Members

        public void OnDialogClosed(IQuickFilingDialog qfDialog)
        {
            // Acts only when PressedButton is 0 and an item was chosen; any other close leaves
            // SelectedItem and the settings unchanged and raises no event.
            if (qfDialog.PressedButton == 0 && qfDialog.SelectedItem != null)
            {
                SelectedItem = qfDialog.SelectedItem;
                // A checked box remembers the item for this window type; an unchecked box resets
                // the stored value to an empty string so no earlier choice is reused.
                if (qfDialog.CheckboxState)
                {
                    if (WindowType == WindowTypeEnum.RecordCard)
                    {
                        Properties.Settings.Default.OneNoteSection = SelectedItem;
                    }
                    else if (WindowType == WindowTypeEnum.Activity)
                    {
                        Properties.Settings.Default.OneNoteActivitySection = SelectedItem;
                    }
                }
                else
                {
                    if (WindowType == WindowTypeEnum.RecordCard)
                    {
                        Properties.Settings.Default.OneNoteSection = string.Empty;
                    }
                    else if (WindowType == WindowTypeEnum.Activity)
                    {
                        Properties.Settings.Default.OneNoteActivitySection = string.Empty;
                    }
                }
                // Saves in both branches and before the event fires, so handlers read the updated
                // settings.
                Properties.Settings.Default.Save();

                if (SectionSelected != null)
                    SectionSelected(this, EventArgs.Empty);
            }
        }

        #endregion
    }
}
