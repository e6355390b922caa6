#nullable enable
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Core.Exporter.ComponentModel;
using braraVio.Data.Contracts.Collections;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Contracts.Tree;
using braraVio.Data.SqlProvider;
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;
using braraVio.Data.Shared;
using Property = braraVio.Interop.DbServer.Property;

namespace braraVio.Core.Exporter {
    /// <summary>
    /// Definiert die Basisklasse für den Import von Quelldateien für braraVio.
    /// </summary>
    public abstract class ExporterBase : IDisposable, IAsyncDisposable {
        #region Private Fields

        private bool _isDisposed;

        #endregion

        #region Protected Fields

        /// <summary>
        /// Field for Scope.
        /// </summary>
        protected ILifetimeScope? _scope;

        #endregion

        #region Events

        /// <summary>
        /// Bietet Informationen zum Fortschritt für Basisvorgänge.
        /// </summary>
        public event EventHandler<ProgressControlEventArgs>? ControlSubProgress;

        /// <summary>
        /// EntityExecuted Occurs, sobald die Entity des aktuell ausgeführten Exportvorgangs importiert wurde, siehe <see cref="ExportEventArgs.Type"/>.
        /// </summary>
        public event EventHandler<ExportEventArgs>? EntityExecuted;

        /// <summary>
        /// EntityExecuting Occurs, sobald die Entity des aktuell ausgeführten Exportvorgangs importiert wird, siehe <see cref="ExportEventArgs.Type"/>.
        /// </summary>
        public event EventHandler<ExportEventArgs>? EntityExecuting;

        /// <summary>
        /// EntryExecuted Occurs, sobald ein Import zur aktuellen Entity beendet wurde, z.B. "Legte neue Firma 'MyCompany() an" siehe <see cref="ExportEventArgs.Name"/>.
        /// </summary>
        public event EventHandler<ExportEventArgs>? EntryExecuted;

        /// <summary>
        /// EntryExecuting Occurs, sobald für die aktuelle Entity ein Eintrag importiert wird, z.B. "Lege neue Firma 'MyCompany' an", siehe <see cref="ExportEventArgs.Name"/>.
        /// </summary>
        public event EventHandler<ExportEventArgs>? EntryExecuting;

        /// <summary>
        /// EntityInitialized Occurs, sobald die Entity des aktuell ausgeführten Imports vollständig initialisiert wurde, siehe <see cref="ExportEventArgs.Type"/>.
        /// </summary>
        public event EventHandler<ExportEventArgs>? EntityInitialzed;

        /// <summary>
        /// EntityInitializing Occurs, sobald die Entity des aktuell ausgeführten Imports initialisiert wird, siehe <see cref="ExportEventArgs.Type"/>.
        /// </summary>
        public event EventHandler<ExportEventArgs>? EntityInitializing;

        /// <summary>
        /// Dieses Ereignis tritt auf, sobald ein Vorgang Änderungen am Prozesse Status meldet.
        /// </summary>
        public event EventHandler<ProgressEventArgs>? NotifyProgress;

        /// <summary>
        /// Dieses Ereignis tritt auf, sobald ein Vorgang Änderungen am Sub-Prozesse Status meldet.
        /// </summary>
        public event EventHandler<ProgressEventArgs>? NotifySubProgress;

        /// <summary>
        /// Dieses Ereignis wird aufgerufen, wenn ein Vorgang eine Nachricht ausgibt.
        /// </summary>
        public event EventHandler<UserMessageEventArgs>? UserMessage;

        #endregion

        #region Private EventHandler

        /// <summary>
        /// Führt die Ereignismethode <see cref="ControlSubProgress"/> aus.
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnSubProgressControl(ProgressControlEventArgs args) {
            OnSubProgressControl(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="ControlSubProgress"/> aus.
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnSubProgressControl(object sender, ProgressControlEventArgs args) {
            ControlSubProgress?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="ControlSubProgress"/> aus.
        /// </summary>
        /// <param name="action">Der auszuführenden Vorgang.</param>
        protected void OnSubProgressControl(ProgressControlAction action) {
            ControlSubProgress?.Invoke(this, new ProgressControlEventArgs(action, null));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="ControlSubProgress"/> aus.
        /// </summary>
        /// <param name="action">Der auszuführenden Vorgang.</param>
        /// <param name="header">Der Titel des Vorgangs.</param>
        protected void OnSubProgressControl(ProgressControlAction action, string? header) {
            ControlSubProgress?.Invoke(this, new ProgressControlEventArgs(action, header));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="ControlSubProgress"/> aus.
        /// </summary>
        /// <param name="action">Der auszuführenden Vorgang.</param>
        /// <param name="header">Der Titel des Vorgangs.</param>
        /// <param name="total">Der maximal durchzuführenden Schritte</param>
        protected void OnSubProgressControl(ProgressControlAction action, string header, int total) {
            ControlSubProgress?.Invoke(this, new ProgressControlEventArgs(action, header, total));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityExecuted"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntityExecuted(ExportEventArgs args) {
            EntityExecuted?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityExecuted"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntityExecuted(object sender, ExportEventArgs args) {
            EntityExecuted?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityExecuted"/> aus;
        /// </summary>
        /// <param name="type">Der Typ der Entität.</param>
        /// <param name="name">Der Name der Entität.</param>
        /// <param name="count">Die Anzahl der insgesamt zubearbeitenden Datensätze.</param>
        protected void OnNotifyEntityExecuted(Type type, string? name = null, int count = 0) {
            EntityExecuted?.Invoke(this, new ExportEventArgs(type, name, count));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntryExecuted"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntryExecuted(ExportEventArgs args) {
            EntryExecuted?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntryExecuted"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntryExecuted(object sender, ExportEventArgs args) {
            EntryExecuted?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntryExecuted"/> aus;
        /// </summary>
        /// <param name="type">Der Typ der Entität.</param>
        /// <param name="name">Der Name der Entität.</param>
        /// <param name="count">Die Anzahl der insgesamt zubearbeitenden Datensätze.</param>
        protected void OnNotifyEntryExecuted(Type type, string? name = null, int count = 0) {
            EntryExecuted?.Invoke(this, new ExportEventArgs(type, name, count));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityExecuting"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntityExecuting(ExportEventArgs args) {
            EntityExecuting?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityExecuting"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntityExecuting(object sender, ExportEventArgs args) {
            EntityExecuting?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityExecuting"/> aus;
        /// </summary>
        /// <param name="type">Der Typ der Entität.</param>
        /// <param name="name">Der Name der Entität.</param>
        /// <param name="count">Die Anzahl der insgesamt zubearbeitenden Datensätze.</param>
        protected void OnNotifyEntityExecuting(Type type, string? name = null, int count = 0) {
            EntityExecuting?.Invoke(this, new ExportEventArgs(type, name, count));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntryExecuting"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntryExecuting(ExportEventArgs args) {
            EntryExecuting?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntryExecuting"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyEntryExecuting(object sender, ExportEventArgs args) {
            EntryExecuting?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntryExecuting"/> aus;
        /// </summary>
        /// <param name="type">Der Typ der Entität.</param>
        /// <param name="name">Der Name der Entität.</param>
        /// <param name="count">Die Anzahl der insgesamt zubearbeitenden Datensätze.</param>
        protected void OnNotifyEntryExecuting(Type type, string? name = null, int count = 0) {
            EntryExecuting?.Invoke(this, new ExportEventArgs(type, name, count));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityInitialzed"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyInitialized(ExportEventArgs args) {
            EntityInitialzed?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityInitialzed"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyInitialized(object sender, ExportEventArgs args) {
            EntityInitialzed?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityInitialzed"/> aus;
        /// </summary>
        /// <param name="type">Der Typ der Entität.</param>
        /// <param name="name">Der Name der Entität.</param>
        /// <param name="count">Die Anzahl der insgesamt zubearbeitenden Datensätze.</param>
        protected void OnNotifyInitialized(Type type, string? name = null, int count = 0) {
            EntityInitialzed?.Invoke(this, new ExportEventArgs(type, name, count));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityInitializing"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyInitializing(ExportEventArgs args) {
            EntityInitializing?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityInitializing"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifyInitializing(object sender, ExportEventArgs args) {
            EntityInitializing?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="EntityInitializing"/> aus;
        /// </summary>
        /// <param name="type">Der Typ der Entität.</param>
        /// <param name="name">Der Name der Entität.</param>
        /// <param name="count">Die Anzahl der insgesamt zubearbeitenden Datensätze.</param>
        protected void OnNotifyInitializing(Type type, string? name = null, int count = 0) {
            EntityInitializing?.Invoke(this, new ExportEventArgs(type, name, count));
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="NotifyProgress"/> aus;
        /// </summary>
        /// <param name="current">Der aktuelle Vorgangsschritt.</param>
        /// <param name="total">Die Anzahl der insgesamt durchzuführenden Vorgangsschritte.</param>
        protected void OnNotifyProgress(int current, int total) {
            NotifyProgress?.Invoke(this, new ProgressEventArgs { Current = current, Total = total });
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="NotifySubProgress"/> aus;
        /// </summary>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifySubProgress(ProgressEventArgs args) {
            NotifySubProgress?.Invoke(this, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="NotifySubProgress"/> aus;
        /// </summary>
        /// <param name="sender">Das auslösende Objekt.</param>
        /// <param name="args">Enthält Daten des Ereignisses.</param>
        protected void OnNotifySubProgress(object sender, ProgressEventArgs args) {
            NotifySubProgress?.Invoke(sender, args);
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="NotifySubProgress"/> aus;
        /// </summary>
        /// <param name="current">Der aktuelle Vorgangsschritt.</param>
        /// <param name="total">Die Anzahl der insgesamt durchzuführenden Vorgangsschritte.</param>
        protected void OnNotifySubProgress(int current, int total) {
            NotifySubProgress?.Invoke(this, new ProgressEventArgs { Current = current, Total = total });
        }

        /// <summary>
        /// Führt die Ereignismethode <see cref="NotifySubProgress"/> aus;
        /// </summary>
        /// <param name="header">Der Titel des auszuführenden Vorgangs.</param>
        /// <param name="total">Die Anzahl der insgesamt durchzuführenden Vorgangsschritte.</param>
        protected void OnNotifySubProgress(string header, int total) {
            // The header argument is not passed on; only the total reaches subscribers.
            NotifySubProgress?.Invoke(this, new ProgressEventArgs { Total = total });
        }

        /// <summary>
        /// Löst das Ereignis <see cref="UserMessage"/> aus.
        /// </summary>
        /// <param name="message">Die Nachricht.</param>
        /// <param name="severity">Der Schweregrad der Nachricht.</param>
        protected virtual void OnUserMessage(string message = "", UserMessageSeverity severity = UserMessageSeverity.Information) {
            UserMessage?.Invoke(this, new UserMessageEventArgs(message, severity));
        }

        protected virtual void OnUserMessage(object? sender, UserMessageEventArgs args) {
            UserMessage?.Invoke(sender, args);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Zugriff auf den ComponentScope der Anwendung.
        /// </summary>
        protected virtual ILifetimeScope Scope {
            // The scope is created lazily from the application's current scope on first access and
            // owned by this instance; Dispose and DisposeAsync release it and reset the field, so
            // a later access would begin a fresh scope.
            get => _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();
        }

        /// <summary>
        /// Zugriff auf das Ziel.
        /// </summary>
        public string ConnectionString {
            get;
        }

        /// <summary>
        /// Die Datenbankinstanz der braraVio 7.x Datenbank.
        /// </summary>
        public Database? OrgDatabase {
            get;
        }

        /// <summary>
        /// ECK-ID des Benutzers.
        /// </summary>
        public Guid UserObjectId {
            get; set;
        }

        #endregion Properties 

        #region Konstruktor

        /// <summary>
        /// Initialisiert eine Instanz der Klasse <see cref="ExporterBase"/>.
        /// </summary>
        /// <remarks>
        /// Initialisiert eine Instanz der Klasse <see cref="ExporterBase"/>.
        /// </remarks>
        /// <param name="targetConnectionString">Die Verbindungszeichenfolge des Ziels.</param>
        protected ExporterBase(string targetConnectionString) {
            ConnectionString = targetConnectionString;
        }

        /// <summary>
        /// Initialisiert eine Instanz der Klasse <see cref="ExporterBase"/>.
        /// </summary>
        /// <remarks>
        /// Initialisiert eine Instanz der Klasse <see cref="ExporterBase"/>.
        /// </remarks>
        /// <param name="targetConnectionString">Die Verbindungszeichenfolge des Ziels.</param>
        /// <param name="database">Die Datenbankinstanz der Quelle.</param>
        protected ExporterBase(string targetConnectionString, Database database) : this(targetConnectionString) {
            OrgDatabase = database;
        }

        #endregion
        #region IDisposable Implementierung

        /// <summary>
        /// Wird beim Aufrufen von <see cref="Dispose()"/> ausgeführt.
        /// </summary>        
        public void Dispose() {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Die eigentliche Bereinigungsmethode.
        /// </summary>
        /// <param name="disposing">Wird <see langword="true"/> an diese Methode übergeben, können auch auf andere (verwaltete) Objekte ab.
        /// 
        /// Ist der Parameter <see langword="false"/> dürfen nur nicht-verwaltete Objekte verwendet werden!</param>
        protected virtual void Dispose(bool disposing) {

            // Guards against repeated calls, so disposing twice, or synchronously after
            // asynchronously, releases the scope only once.
            if (_isDisposed) {
                return;
            }

            if (disposing) {
                _scope?.Dispose();
                _scope = null;
            }

            _isDisposed = true;
        }

        /// <summary>
        /// Wird beim Aufrufen von <see cref="DisposeAsyncCore"/> ausgeführt.
        /// </summary>
        /// <returns>Instance of type <see cref="System.Threading.Tasks.ValueTask"/>.</returns>
        public async ValueTask DisposeAsync() {
            await DisposeAsyncCore();

            // The scope has already been released asynchronously, so only the disposed flag is set
            // here, and the managed branch is skipped.
            Dispose(disposing: false);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Gibt den ComponentScope asynchron frei.
        /// </summary>
        private async ValueTask DisposeAsyncCore() {
            if (_scope is not null) {
                await _scope.DisposeAsync();
                _scope = null;
            }
        }

        #endregion

        #region Overridables

        /// <summary>
        /// Die Eigentliche Impotmethode. Implementiert in der abgeleiteten Klasse.
        /// </summary>
        public virtual int Execute() {
            // Returns 0 unless a derived class overrides it.
            return 0;
        }

        /// <summary>
        /// Zweist die Properties einer Entität zu.
        /// </summary>
        /// <param name="ngEntry">Die Entität für welche die Eigenschaften zugewiesen werden sollen.</param>
        /// <param name="properties">Liste der Eigenschaften die übernommen werden sollen.</param>
        /// <returns>Anzahl der aufgenommenen Eigenschaften.</returns>
        protected static int ParseProperties(IEntityWithProperties ngEntry, IEnumerable properties) {
            // A null list counts as zero properties and leaves the entity unchanged, so no
            // existing properties are deleted.
            if (properties != null) {
                // Cast throws InvalidCastException as soon as it reaches an element that is not a
                // Property.
                return ParseProperties(ngEntry, properties.Cast<Property>());
            }

            return 0;
        }

        /// <summary>
        /// Zweist die Properties einer Entität zu.
        /// </summary>
        /// <param name="ngEntry">Die Entität für welche die Eigenschaften zugewiesen werden sollen.</param>
        /// <param name="ksProperties">Liste der Eigenschaften die übernommen werden sollen.</param>
        /// <returns>Anzahl der aufgenommenen Eigenschaften.</returns>
        protected static int ParseProperties(IEntityWithProperties ngEntry, IEnumerable<Property> ksProperties) {
            // Snapshot of the names present before copying; every name matched by an incoming
            // property is removed from this list, and what is left is deleted afterwards.
            var ngProperties = ngEntry.Properties.Select(s => s.Name).ToList();
            var count = 0;

            // link the properties
            foreach (var ksProperty in ksProperties) {
                // Every incoming property is added regardless of a match, and each one counts
                // toward the returned total, including duplicates.
                ngEntry.Properties.Add(ksProperty.Name, ksProperty.Value, false);
                // Names are matched case-insensitively, so "Color" and "COLOR" refer to the same
                // existing property.
                var property = ngProperties.FirstOrDefault(p => p.Equals(ksProperty.Name, StringComparison.OrdinalIgnoreCase));

                if (property != null && ngProperties.FirstOrDefault(p => p.Equals(property, StringComparison.OrdinalIgnoreCase)) is { } counterpart) {
                    ngProperties.Remove(counterpart);
                }

                count++;
            }

            // Nothing left over means every existing property was supplied again, so no deletion
            // pass is needed.
            if (!ngProperties.Any()) {
                return count;
            }

            // delete all properties there are 
            foreach (var property in ngProperties) {
                // Deletes only the first property whose name matches case-insensitively, once per
                // leftover name.
                if (ngEntry.Properties.FirstOrDefault(p => p.Name.Equals(property, StringComparison.OrdinalIgnoreCase)) is { } counterpart) {
                    ngEntry.Properties.Remove(counterpart);
                }
            }

            return count;
        }

        /// <summary>
        /// Zweist die Properties einer Entität zu.
        /// </summary>
        /// <param name="ngEntity">Die Entität für welche die Eigenschaften zugewiesen werden sollen.</param>
        /// <param name="ksProperties">Liste der Eigenschaften die übernommen werden sollen.</param>
        /// <param name="context">Der Datenbankkontext.</param>
        protected async Task ExportPropertiesAsync(IEntityWithProperties ngEntity, IEnumerable<Property> ksProperties, DbContext context) {
            // Remembers whether the connection was already open so the finally block closes it
            // only when this method was the one that left it open, and leaves a caller's open
            // connection untouched.
            var mustCloseConnection = context.Database.GetDbConnection().State != ConnectionState.Open;

            try {
                // Runs synchronously; the name ends in Async but the method returns void and only
                // changes the in-memory property collection before it is saved.
                ParsePropertiesAsync(ngEntity, ksProperties);
                await ngEntity.Properties.SaveAsync();
            } finally {
                if (mustCloseConnection) {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }

        /// <summary>
        /// Aktualisiert u.a. die <see cref="ITitledEntity.TitleObjectId"/> und erzeugt <see cref="ITitledEntity.TitleTranslations"/>.
        /// </summary>
        /// <param name="ngTitledEntity">Die Entität mit Titel.</param>
        /// <param name="context">Der Datenbankkontext.</param>
        protected static async Task ExportTranslationsAsync(ITitledEntity ngTitledEntity, SharedDataContext context) {
            // Without a title expression there is no identifier to look up, so the entity keeps
            // its current title id and translations.
            if (string.IsNullOrEmpty(ngTitledEntity.TitleExpression)) {
                return;
            }

            var identifier = ParseLegacyIdentifier(ngTitledEntity.TitleExpression);
            await ExportTranslationsAsync(ngTitledEntity, identifier, context);
        }

        /// <summary>
        /// Aktualisiert u.a. die <see cref="ITranslation.ReferenceObjectId"/> und erzeugt <see cref="ITitledEntity.TitleTranslations"/>.
        /// </summary>
        /// <param name="ngTitledEntity">Die Entität mit Titel.</param>
        /// <param name="identifier">Der Kurztextschlüssel.</param>
        /// <param name="context">Der Datenbankkontext.</param>
        protected static async Task ExportTranslationsAsync(ITitledEntity ngTitledEntity, string identifier, SharedDataContext context) {
            var targetTranslations = new List<Translation>();
            var translations = context.Translations.AsNoTracking()
                .Where(p => p.LegacyIdentifier == identifier)
                .ToList();

            // Reuses the reference id of an existing translation so new entries join the same
            // group; when none exist a fresh id is generated, so every call with an unknown
            // identifier produces a new group id.
            ngTitledEntity.TitleObjectId = translations.FirstOrDefault()?.ReferenceObjectId ?? Guid.NewGuid();
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try {
                if (closeOnExit) {
                    await context.Database.OpenConnectionAsync();
                }

                using (var command = context.Database.GetDbConnection().CreateCommand()) {
                    command.CommandType = CommandType.Text;
                    // Only the first row is read; if the table holds several rows for one
                    // identifier, the rest are ignored.
                    command.CommandText = "SELECT [deu], [eng], [fra] FROM [dbo].[Translations] WHERE [Identifier] = @p0";
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    command.Parameters.Add(new SqlParameter("@p0", identifier));

                    using (var reader = await command.ExecuteReaderAsync()) {
                        if (reader.HasRows) {
                            await reader.ReadAsync();

                            // parse translations
                            foreach (var language in new[] {"deu", "eng", "fra"}) {
                                var ordinal = reader.GetOrdinal(language);

                                if (reader.IsDBNull(ordinal)) {
                                    continue;
                                }

                                var value = reader.GetString(ordinal);

                                // Empty strings are skipped like NULL, so an empty source text
                                // never overwrites or creates a translation.
                                if (string.IsNullOrEmpty(value)) {
                                    continue;
                                }

                                // Existing translations are matched by exact language code; a
                                // match is updated and reused instead of creating a duplicate
                                // entry for the same language.
                                if (translations.FirstOrDefault(p => p.IsoLanguage.Equals(language)) is not { } translation) {
                                    targetTranslations.Add(new Translation(ngTitledEntity.TitleObjectId!.Value, _cultures[language]) { IsoLanguage = language, LegacyIdentifier = identifier, Value = value });
                                } else {
                                    translation.Value = value;
                                    targetTranslations.Add(translation);
                                }
                            }
                        }
                    }
                }

                // Translations are added in the order of the language array; if no row or no
                // non-empty column is found, an empty group is added.
                ngTitledEntity.TitleTranslations.AddGroup(targetTranslations);
            } finally {
                if (closeOnExit) {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }

        #endregion

        #region People's Zone

        /// <summary>
        /// Must be implemented - parse the connection, open command and writes the entries in the apropiate table. 
        /// </summary>
        public virtual void Initialize() {
        }

        /// <summary>
        /// Ermittelt den Kurztextschlüssel anhand eines von ECK:OPEN gelierferten Literalausdrucks.
        /// </summary>
        /// <param name="legacyIdentifier">Literalausdruck aus ECK:OPEN.</param>
        /// <returns>Instance of type <see cref="string"/>. On failure the return value is <see cref="string.Empty"/>.</returns>
        /// <remarks>In braraVio 7.x sind Literalausdrücke in der Datenbank in der View <c>_eckOpenLiterals</c> enthalten.</remarks>
        public static string ParseLegacyIdentifier(string legacyIdentifier) {
            // Takes the text after the first "(" up to the next comma; with no "(" IndexOf yields
            // -1, so the whole string is used. Example: X("ab_c", 1) gives "ab_c", and "\"ab\""
            // becomes "_ab_" and is trimmed to "ab".
            var expression = legacyIdentifier.Substring(legacyIdentifier.IndexOf("(", StringComparison.Ordinal) + 1).Split(',');
            // Split always returns at least one element, so the empty-string branch is never
            // taken; an input without a usable first argument yields whatever text precedes the
            // first comma.
            return expression.Length >= 1 ? expression[0].Trim().Replace("\"", "_").Trim('_') : string.Empty;
        }

        /// <summary>
        /// Zweist die Properties einer Entität zu.
        /// </summary>
        /// <param name="ngEntity">Die Entität für welche die Eigenschaften zugewiesen werden sollen.</param>
        /// <param name="ksProperties">Liste der Eigenschaften die übernommen werden sollen.</param>
        protected void ParsePropertiesAsync(IEntityWithProperties ngEntity, IEnumerable<Property> ksProperties) {
            // Tracks existing properties by ObjectId; an id that Add returns for an incoming
            // property is removed, and every id left over is deleted.
            var ngProperties = ngEntity.Properties.Select(s => s.ObjectId).ToList();

            // link the properties
            foreach (var ksProperty in ksProperties) {
                var property = ngEntity.Properties.Add(ksProperty.Name, ksProperty.Value, false);
                // If Add returns an existing property for a known name, its id is removed here and
                // it survives; ids of newly created properties are not in the list, so removing
                // them does nothing.
                ngProperties.Remove(property.ObjectId);
            }

            if (!ngProperties.Any()) {
                return;
            }

            // delete all properties there are 
            foreach (var propertyId in ngProperties) {
                ngEntity.Properties.Remove(propertyId);
            }
        }

        /// <summary>
        /// Zweist die Properties einer Entität zu.
        /// </summary>
        /// <param name="ngEntity">Die Entität für welche die Eigenschaften zugewiesen werden sollen.</param>
        /// <param name="ksProperties">Liste der Eigenschaften die übernommen werden sollen.</param>
        protected void ParsePropertiesAsync(IEntityWithProperties ngEntity, braraVio.Interop.Data.Properties ksProperties) {
            var ngProperties = ngEntity.Properties.Select(s => s.ObjectId).ToList();

            // verlinken der Eigenschaften
            foreach (var property in from object peProperty in ksProperties
                                     where peProperty is braraVio.Interop.Data.Property
                                     let property = ngEntity.Properties.Add(((braraVio.Interop.Data.Property)peProperty).Name, ((braraVio.Interop.Data.Property)peProperty).Value, false)
                                     select property) {
                ngProperties.Remove(property.ObjectId);
            }

            // löschen der Eigenschaften die ua im prowide({ke}) nicht definiert sind.
            if (!ngProperties.Any()) {
                return;
            }

            foreach (var guid in ngProperties) {
                ngEntity.Properties.Remove(guid);
            }
        }

        /// <summary>
        /// Prüft ob bereits Übersetzungen vorliegen und kopiert diese falls Übersetzungen vorliegen bzw. ermittelt <see cref="TranslationGroup.TranslationObjectId"/> im anderen Fall.
        /// </summary>
        /// <param name="context">-</param>
        /// <param name="group">-</param>
        /// <param name="identifier">-</param>
        /// <returns>Gibt <see langword="true"/> wenn der Schlüssel <paramref name="identifier"/> übersetzt ist, ansonsten <see langword="false"/>.</returns>
        public static bool ParseTranslationsGroup(DbContext context, TranslationGroup group, string identifier) {

            // place rule
            if (string.IsNullOrEmpty(identifier)) {
                return false;
            }

            // Remembers whether the connection was closed on entry so only a connection this
            // method opened is closed again in the finally block.
            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try {
                var isTranslated = false;

                // have translations?
                if (context.Set<Translation>().AsNoTracking().Any(p => p.LegacyIdentifier == identifier)) {
                    // Any and First issue two queries; the group takes the reference id of the
                    // first existing translation so updates stay within the group already stored.
                    group.TranslationObjectId = context.Set<Translation>().AsNoTracking().Where(p => p.LegacyIdentifier == identifier).First().ReferenceObjectId;
                    // Clearing drops elements already in the group before the query, so existing
                    // values come only from the database row read below.
                    group.TranslationElements.Clear();
                    isTranslated = true;
                } else {
                    group.TranslationObjectId = Guid.NewGuid();
                }

                using (var command = context.Database.GetDbConnection().CreateCommand()) {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "SELECT [deu], [eng], [fra] FROM [dbo].[Translations] WHERE [Identifier] = @identifier";
                    // Joins the context's current transaction if there is one; a command on a
                    // connection with an open transaction must be enrolled in it, or execution
                    // fails.
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    command.Parameters.Add(new SqlParameter("@identifier", identifier));

                    // The connection is opened after the EF queries above, which open and close it
                    // themselves when it is closed.
                    if (closeOnExit) {
                        context.Database.OpenConnection();
                    }

                    using (var reader = command.ExecuteReader()) {
                        if (reader.HasRows) {
                            reader.Read();

                            foreach (var language in new[] { "deu", "eng", "fra" }) {
                                var ordinal = reader.GetOrdinal(language);

                                if (reader.IsDBNull(ordinal)) {
                                    continue;
                                }

                                var value = reader.GetString(ordinal);

                                // Matches by suffix, ignoring case, so an IsoLanguage such as
                                // "xx-deu" or "DEU" counts as the same language as "deu".
                                if (group.FirstOrDefault(p => p.IsoLanguage.EndsWith(language, StringComparison.OrdinalIgnoreCase)) is { } existingTranslation) {
                                    existingTranslation.Value = value;
                                } else {
                                    // Unlike the title export, empty strings are stored here; only
                                    // NULL columns are skipped.
                                    group.AddTranslation(new Translation(group.TranslationObjectId.Value, _cultures[language]) { Value = value, LegacyIdentifier = identifier });
                                }
                            }
                        }
                    }
                }

                // True only when translations for the identifier already existed; values read from
                // the Translations table do not change the result.
                return isTranslated;
            } finally {
                if (closeOnExit) {
                    context.Database.CloseConnection();
                }
            }
        }

        /// <summary>
        /// Asynchrone Mode of <see cref="ParseTranslationsGroup"/>.
        /// </summary>
        /// <param name="context">-</param>
        /// <param name="group">-</param>
        /// <param name="identifier">-</param>
        /// <returns>Gibt <see langword="true"/> wenn der Schlüssel <paramref name="identifier"/> übersetzt ist, ansonsten <see langword="false"/>.</returns>
        public static async Task<bool> ParseTranslationsGroupAsync(DbContext context, TranslationGroup group, string identifier) {

            // place rule
            if (string.IsNullOrEmpty(identifier)) {
                return false;
            }

            var closeOnExit = context.Database.GetDbConnection().State != ConnectionState.Open;

            try {
                var isTranslated = false;

                // have translations?
                if (context.Set<Translation>().AsNoTracking().Any(p => p.LegacyIdentifier == identifier)) {
                    group.TranslationObjectId = context.Set<Translation>().AsNoTracking().Where(p => p.LegacyIdentifier == identifier).First().ReferenceObjectId;
                    group.TranslationElements.Clear();
                    isTranslated = true;
                } else {
                    group.TranslationObjectId = Guid.NewGuid();
                }

                using (var command = context.Database.GetDbConnection().CreateCommand()) {
                    command.CommandType = CommandType.Text;
                    command.CommandText = "SELECT [deu], [eng], [fra] FROM [dbo].[Translations] WHERE [Identifier] = @identifier";
                    command.Transaction = context.Database.CurrentTransaction?.GetDbTransaction();
                    command.Parameters.Add(new SqlParameter("@identifier", identifier));

                    // Opened after the EF queries and before executing the reader, matching the
                    // synchronous version.
                    if (closeOnExit) {
                        await context.Database.OpenConnectionAsync();
                    }

                    using (var reader = await command.ExecuteReaderAsync()) {
                        if (reader.HasRows) {
                            await reader.ReadAsync();

                            foreach (var language in new[] { "deu", "eng", "fra" }) {
                                var ordinal = reader.GetOrdinal(language);

                                if (reader.IsDBNull(ordinal)) {
                                    continue;
                                }

                                var value = reader.GetString(ordinal);

                                if (group.FirstOrDefault(p => p.IsoLanguage.EndsWith(language, StringComparison.OrdinalIgnoreCase)) is { } existingTranslation) {
                                    existingTranslation.Value = value;
                                } else {
                                    group.AddTranslation(new Translation(group.TranslationObjectId.Value, _cultures[language]) { Value = value, LegacyIdentifier = identifier });
                                }
                            }
                        }
                    }
                }

                return isTranslated;
            } finally {
                if (closeOnExit) {
                    await context.Database.CloseConnectionAsync();
                }
            }
        }

        #endregion

        /// <summary>
        /// Maps binding languages and specific cultures.
        /// </summary>
        protected static readonly IDictionary<string, string> _cultures = new Dictionary<string, string> { { "deu", "de-DE" }, { "eng", "en-US" }, { "fra", "fr-FR" } };


    }
}
