using System;
using Application = braraVio.Interop.Data.Application;

namespace braraVio.CRM.OneNote.AddIn
{
    public partial class Ribbon
    {
        /// <summary>
        /// The running CRM client hands itself to the add-in (105 calls this through the add-in's
        /// COM object): its database takes the activities, and the activity buttons come alive.
        /// </summary>
        public void RegisterApplication(Application application)
        {
            try
            {
                if (application == null) throw new ArgumentException("application");
                if (_repository != null) _repository.OrgData = application;
                _ribbon.Invalidate();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
    }
}
