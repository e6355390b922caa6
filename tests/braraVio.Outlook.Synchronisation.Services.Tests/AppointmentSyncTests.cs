using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Enums.Syncing;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Repositories.Outlook;
using braraVio.Outlook.Synchronisation.API.Interfaces.Gateways.Selections;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.NotificationArea;
using braraVio.Outlook.Synchronisation.Common.Helpers.Extensions.Outlook;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;
using Microsoft.Office.Interop.Outlook;
using Xunit;

namespace braraVio.Outlook.Synchronisation.Services.Tests
{
    [Collection(nameof(Engine))]
    public class AppointmentSyncTests
    {
        private static string DataFile(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", name);

        /// <summary>
        /// The add-in's SynchronizeAppointments: the activities that meet the table's
        /// OSOLS_AppointmentsSyncPrq within its day window against the calendar, by ID and
        /// modification time, the database winning a tie.
        /// </summary>
        [Fact]
        public async Task Appointments_sync_both_ways()
        {
            using var engine = new Engine("crm.xml");
            engine.TakeSnapshot();

            var presenter = engine.Factory.Create<INotifyIconPresenter>();
            presenter.Reset();
            var folder = engine.Outlook.GetOutlookFolder(OlDefaultFolders.olFolderCalendar, null);
            StoreFile.Load(folder, DataFile("calendar.xml"));
            engine.Factory.Create<IOutlookBaseRepository>().OlFolderData.AppointmentsTarget = folder;
            var gateway = engine.Factory.Create<IOlAppointmentItem>();
            gateway.SynchronizationType = SyncingType.Both;

            await engine.Factory.Create<IFilingService<SearchConfiguration, ImportConfiguration>>().OlSynchronizationProc(gateway);
            var result = await presenter.TaskCompletionSource.Task;

            var appointments = folder.Items.Cast<AppointmentItem>().ToDictionary(a => a.Subject, a => a);
            Assert.Equal("Büro DB", appointments["Besprechung Berg"].Location);   // database newer: Outlook updated
            Assert.Equal("Raum 2", appointments["Telefonat Cord"].Location);      // Outlook newer: kept, and written to the record
            Assert.Equal("Messe DB", appointments["Messe"].Location);             // same time: the database wins
            Assert.Equal(new DateTime(2024, 6, 12, 9, 0, 0), appointments["Workshop Dorn"].Start);   // new activity: created in Outlook
            Assert.Equal("3", (string)appointments["Workshop Dorn"].UserProperties["orgID"].Value);
            Assert.False(appointments.ContainsKey("Notiz Ernst"));              // not an appointment (OSOLS_AppointmentsSyncPrq)
            Assert.False(appointments.ContainsKey("Abgesagt"));                 // its record is gone: deleted in Outlook
            Assert.True(appointments.ContainsKey("Zahnarzt"));                  // not linked: left alone

            var activities = new ServerClass().Open(engine.DatabaseFile, "ADMIN", "secret").Tables["Aktivitaeten"];
            Assert.True(activities.FindOid("t2"));
            Assert.Equal("Raum 2", activities.Fields["Ort"].Value);
            Assert.Contains("Von insgesamt", (string)result);
        }

        /// <summary>
        /// An appointment moved in Outlook beyond the calendar's day window is looked up by its
        /// activity; its room number "3.12", which reads like a date, reaches the activity's text
        /// field as written.
        /// </summary>
        [Fact]
        public async Task An_appointment_moved_out_of_the_window_keeps_a_location_that_reads_like_a_date()
        {
            using var engine = new Engine("crm.xml");
            engine.TakeSnapshot();

            var presenter = engine.Factory.Create<INotifyIconPresenter>();
            presenter.Reset();
            var folder = engine.Outlook.GetOutlookFolder(OlDefaultFolders.olFolderCalendar, null);
            StoreFile.Load(folder, DataFile("calendar.xml"));
            var moved = folder.Items.Cast<AppointmentItem>().Single(a => a.Subject == "Telefonat Cord");
            moved.Start = DateTime.Today.AddYears(20);
            moved.End = moved.Start.AddMinutes(30);
            moved.Location = "3.12";
            engine.Factory.Create<IOutlookBaseRepository>().OlFolderData.AppointmentsTarget = folder;
            var gateway = engine.Factory.Create<IOlAppointmentItem>();
            gateway.SynchronizationType = SyncingType.Both;

            await engine.Factory.Create<IFilingService<SearchConfiguration, ImportConfiguration>>().OlSynchronizationProc(gateway);
            await presenter.TaskCompletionSource.Task;

            var activities = new ServerClass().Open(engine.DatabaseFile, "ADMIN", "secret").Tables["Aktivitaeten"];
            Assert.True(activities.FindOid("t2"));
            Assert.Equal("3.12", activities.Fields["Ort"].Value);
        }

        /// <summary>
        /// A sync that the user has cancelled reads no activities: the repository's read ends as
        /// cancelled and gives back no slot of its lock that it never took.
        /// </summary>
        [Fact]
        public async Task A_cancelled_read_of_activities_ends_as_cancelled()
        {
            using var engine = new Engine("crm.xml");
            var activities = engine.Factory.Create<IOrgActivityRepository>();
            using var cancel = new CancellationTokenSource();
            cancel.Cancel();

            await Assert.ThrowsAnyAsync<OperationCanceledException>(() =>
                activities.QueryAsync(new KeyValuePair<string, string[,]>("Aktivitaeten", new string[0, 5]), cancel.Token));
        }
    }
}
