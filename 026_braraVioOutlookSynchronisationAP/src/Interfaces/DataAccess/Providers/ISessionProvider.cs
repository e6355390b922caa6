/*
 * Holds the CRM application and two database sessions, a foreground Session and a
 * BackgroundSession. SetActiveApplication switches the application, optionally with a timer, and
 * CheckConnection tests the connection. TableChanged signals changes to a table.
 */
using System;
using braraVio.Interop.Data;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers
{
    public interface ISessionProvider
    {
        event EventHandler TableChanged;

        Application  Application { get; }
        Database     Session { get; }
        Database     BackgroundSession { get; }

        bool CheckConnection();
        void DropApplication(object application);

        void SetActiveApplication(Application application, IExecutionTimer timer = null);
    }
}
