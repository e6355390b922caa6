/*
 * Holds the Outlook application, its MAPI namespace, the target folder data and a running counter
 * for the repositories built on it.
 */
using Microsoft.Office.Interop.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.Folders;

namespace braraVio.Outlook.Synchronisation.DataAccess.Repositories.Outlook
{
    internal abstract class OutlookBaseRepository : IOutlookBaseRepository
    {
        /// <summary>
        /// Both fields are static, so the counter and namespace are shared by every instance of
        /// every subclass. Setting Application or Counter on one instance changes them for all.
        /// </summary>
        protected static int _counter = 0;
        protected static NameSpace _nameSpace;
        private Application _application;

        protected OutlookBaseRepository(IOlFolderData olFolderData)
        {
            OlFolderData = olFolderData;
        }

        public IOlFolderData OlFolderData { get; set; }

        public virtual Application Application
        {
            get => _application;
            set
            {
                // A null assignment is ignored, leaving the previous application and namespace in
                // place.
                if (value != null)
                {
                    _application = value;
                    _nameSpace = value.GetNamespace("MAPI");
                }
            }
        }

        public virtual int Counter { get => _counter; set => _counter = value;
        }
    }
}
