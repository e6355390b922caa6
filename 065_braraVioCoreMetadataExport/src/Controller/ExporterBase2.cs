using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Autofac;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts.ComponentModel;
using braraVio.Core.Exporter.ComponentModel;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Interop.DbServer;
using braraVio.Interop.Data;
using braraVio.Metadata.Contracts;
using Properties = braraVio.Interop.Data.Properties;
using Property = braraVio.Interop.DbServer.Property;

namespace braraVio.Core.MetadataExport.Controller
{
  /// <summary>
  /// Basisklasse fuer Export-Controller
  /// </summary>
  public abstract class ExporterBase2 : IDisposable, IAsyncDisposable
  {
    #region Internal... :)

    /// <summary>
    /// Maps three-letter language codes to culture names. Codes outside these three have no entry,
    /// and indexing with them throws KeyNotFoundException.
    /// </summary>
    protected static readonly IDictionary<string, string> _cultures = new Dictionary<string, string> { { "deu", "de-DE" }, { "eng", "en-US" }, { "fra", "fr-FR" } };

    private bool _isDisposed;

    protected ILifetimeScope _scope;

    /// <summary>
    /// The public events forward to these private backing fields. The OnXXX helpers raise them with
    /// a null check, so raising an event with no subscribers does nothing.
    /// </summary>
    private event EventHandler<ProgressControlEventArgs> _controlSubProgress;
    private event EventHandler<ExportEventArgs> _exportEntityExecuted;
    private event EventHandler<ExportEventArgs> _exportEntryExecuted;
    private event EventHandler<ExportEventArgs> _exportEntityExecuting;
    private event EventHandler<ExportEventArgs> _exportEntryExecuting;
    private event EventHandler<ExportEventArgs> _exportEntityInitialized;
    private event EventHandler<ExportEventArgs> _exportEntityInitializing;
    private event EventHandler<ProgressEventArgs> _notifyProgress;
    private event EventHandler<ProgressEventArgs> _notifySubProgress;
    private event EventHandler<UserMessageEventArgs> _userMessage;

    #endregion

    #region Public EventHandler

    /// <summary>
    /// Benachrichtigt bei Progress-Ereignissen im Sub-Prozesse (fuer einzelne Sichten)
    /// Optional wenn man einzelnen Datensaetze tracken will.
    /// </summary>
    public event EventHandler<ProgressControlEventArgs> ControlSubProgress
    {
      add => _controlSubProgress += value;
      remove => _controlSubProgress -= value;
    }

    /// <summary>
    /// Event wird beim Abschliessen einer Entität gefeuert
    /// </summary>
    public event EventHandler<ExportEventArgs> EntityExecuted
    {
      add => _exportEntityExecuted += value;
      remove => _exportEntityExecuted -= value;
    }

    /// <summary>
    /// Event wird beim Ausführen einer Enität gefeuert
    /// </summary>
    public event EventHandler<ExportEventArgs> EntityExecuting
    {
      add => _exportEntityExecuting += value;
      remove => _exportEntityExecuting -= value;
    }

    /// <summary>
    /// Event wird gefeuert wenn ein einzelner bzw. mehrere Datensätze veraendert wurde
    /// </summary>
    public event EventHandler<ExportEventArgs> EntryExecuted
    {
      add => _exportEntryExecuted += value;
      remove => _exportEntryExecuted -= value;
    }

    /// <summary>
    /// Event wird gefeuert wenn ein Datensatz veraendert werden soll
    /// </summary>
    public event EventHandler<ExportEventArgs> EntryExecuting
    {
      add => _exportEntryExecuting += value;
      remove => _exportEntryExecuting -= value;
    }

    /// <summary>
    /// Event wird gefeuert wenn Entittät initiiert wurde
    /// </summary>
    public event EventHandler<ExportEventArgs> EntityInitialzed
    {
      add => _exportEntityInitialized += value;
      remove => _exportEntityInitialized -= value;
    }

    /// <summary>
    /// Event wird gefeuert wenn Entität initiiert wird
    /// </summary>
    public event EventHandler<ExportEventArgs> EntityInitializing
    {
      add => _exportEntityInitializing += value;
      remove => _exportEntityInitializing -= value;
    }

    /// <summary>
    /// Benachrichtigt bei Progress-Ereignissen
    /// </summary>
    public event EventHandler<ProgressEventArgs> NotifyProgress
    {
      add => _notifyProgress += value;
      remove => _notifyProgress -= value;
    }

    /// <summary>
    /// Benachrichtigt bei Progress-Ereignissen im Sub-Prozesse (fuer einzelne Sichten)
    /// Optional wenn man einzelnen Datensaetze tracken will.
    /// </summary>
    public event EventHandler<ProgressEventArgs> NotifySubProgress
    {
      add => _notifySubProgress += value;
      remove => _notifySubProgress -= value;
    }

    /// <summary>
    /// Benachrichtigung über Fehlermeldungen.
    /// </summary>
    public event EventHandler<UserMessageEventArgs> UserMessage
    {
      add => _userMessage += value;
      remove => _userMessage -= value;
    }

    #endregion

    #region OnXXX

    /// <summary>
    /// Event wird ausgefuehrt, wenn Ladevorgaenge begonnen oder beendet werden.
    /// </summary>
    /// <param name="args">Parameterargumente</param>
    protected void OnSubProgressControl(ProgressControlEventArgs args)
    {
      OnSubProgressControl(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn Ladevorgaenge begonnen oder beendet werden.
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Parametertypen</param>
    protected void OnSubProgressControl(object sender, ProgressControlEventArgs args)
    {
      _controlSubProgress?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgeführt, wenn Ladevorgänge begonnen oder beendet werden.
    /// </summary>
    /// <param name="action">>Ladevorgang Aktion (Kontrolle)</param>
    protected void OnSubProgressControl(ProgressControlAction action)
    {
      _controlSubProgress?.Invoke(this, new ProgressControlEventArgs(action));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn Ladevorgaenge begonnen oder beendet werden.
    /// </summary>
    /// <param name="action">Ladevorgang Aktion (Kontrolle)</param>
    /// <param name="header">Kopfzeile</param>
    protected void OnSubProgressControl(ProgressControlAction action, string header)
    {
      _controlSubProgress?.Invoke(this, new ProgressControlEventArgs(action, header));
    }

    /// <summary>
    /// Event wird ausgeführt, wenn Ladevorgänge begonnen oder beendet werden.
    /// </summary>
    /// <param name="action">Ladevorgang Aktion (Kontrolle)</param>
    /// <param name="header">Kopfzeile</param>
    /// <param name="total">Anzahl Abschnitte</param>
    protected void OnSubProgressControl(ProgressControlAction action, string header, int total)
    {
      _controlSubProgress?.Invoke(this, new ProgressControlEventArgs(action, header, total));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn eine Block exportiert wurde 
    /// </summary>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntityExecuted(ExportEventArgs args)
    {
      _exportEntityExecuted?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wurde
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntityExecuted(object sender, ExportEventArgs args)
    {
      _exportEntityExecuted?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgeführt, wenn ein Block exportiert wurde
    /// </summary>
    /// <param name="type">Typ der exportierten Entität</param>
    /// <param name="name">Identifizierende Bezeichnung des exportierten Datensatzes</param>
    /// <param name="count">Anzahl exportierter Datensätze</param>
    protected void OnNotifyEntityExecuted(Type type, string name = null, int count = default)
    {
      _exportEntityExecuted?.Invoke(this, new ExportEventArgs(type, name, count));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Datensatz exportiert wurde 
    /// </summary>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntryExecuted(ExportEventArgs args)
    {
      _exportEntryExecuted?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Datensatz exportiert wurde
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntryExecuted(object sender, ExportEventArgs args)
    {
      _exportEntryExecuted?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgeführt, wenn ein Datensatz exportiert wurde
    /// </summary>
    /// <param name="type">Typ der exportierten Entität</param>
    /// <param name="name">Identifizierende Bezeichnung des exportierten Datensatzes</param>
    /// <param name="count">Anzahl exportierter Datensätze</param>
    protected void OnNotifyEntryExecuted(Type type, string name = null, int count = default)
    {
      _exportEntryExecuted?.Invoke(this, new ExportEventArgs(type, name, count));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block eines Datensatzes exportiert wird 
    /// </summary>
    /// <param name="args">Ereignisargumente vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntityExecuting(ExportEventArgs args)
    {
      _exportEntityExecuting?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block eines Datensatzes exportiert wird
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntityExecuting(object sender, ExportEventArgs args)
    {
      _exportEntityExecuting?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgeführt, wenn ein Block eines Datensatzes exportiert wird
    /// </summary>
    /// <param name="type">Typ der zu exportierenden Entität</param>
    /// <param name="name">Identifizierende Bezeichnung des zu exportierenden Datensatzes</param>
    /// <param name="count">Anzahl exportierter Datensätze</param>
    protected void OnNotifyEntityExecuting(Type type, string name = null, int count = default)
    {
      _exportEntityExecuting?.Invoke(this, new ExportEventArgs(type, name, count));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Datensatz exportiert wird 
    /// </summary>
    /// <param name="args">Ereignisargumente vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntryExecuting(ExportEventArgs args)
    {
      _exportEntryExecuting?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Datensatz exportiert wird
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyEntryExecuting(object sender, ExportEventArgs args)
    {
      _exportEntryExecuting?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Datensatz exportiert wird
    /// </summary>
    /// <param name="type">Typ Entität zu exportierenden Datensazes</param>
    /// <param name="name">Identifizierende Bezeichnung des zu exportierenden Datensatzes</param>
    /// <param name="count">Anzahl exportierter Datensätze</param>
    protected void OnNotifyEntryExecuting(Type type, string name = null, int count = default)
    {
      _exportEntryExecuting?.Invoke(this, new ExportEventArgs(type, name, count));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wurde 
    /// </summary>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyInitialized(ExportEventArgs args)
    {
      _exportEntityInitialized?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wurde
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyInitialized(object sender, ExportEventArgs args)
    {
      _exportEntityInitialized?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wurde
    /// </summary>
    /// <param name="type">Typ der exportierten Entität</param>
    /// <param name="name">Identifizierende Bezeichnung des exportierten Datensatzes</param>
    /// <param name="count">Anzahl exportierter Datensätze</param>
    protected void OnNotifyInitialized(Type type, string name = null, int count = default)
    {
      _exportEntityInitialized?.Invoke(this, new ExportEventArgs(type, name, count));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wird 
    /// </summary>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyInitializing(ExportEventArgs args)
    {
      _exportEntityInitializing?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wird
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="ExportEventArgs"/></param>
    protected void OnNotifyInitializing(object sender, ExportEventArgs args)
    {
      _exportEntityInitializing?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Block exportiert wird
    /// </summary>
    /// <param name="type">Typ der exportierten Entität</param>
    /// <param name="name">Identifizierende Bezeichnung des exportierten Datensatzes</param>
    /// <param name="count">Anzahl exportierter Datensätze</param>
    protected void OnNotifyInitializing(Type type, string name = null, int count = default)
    {
      _exportEntityInitializing?.Invoke(this, new ExportEventArgs(type, name, count));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Fortschritt auftritt.
    /// </summary>
    /// <param name="current">Aktueller Fortschritt.</param>
    /// <param name="total">Gesamtzahl Fortschritt.</param>
    protected void OnNotifyProgress(int current, int total)
    {
      _notifyProgress?.Invoke(this, new ProgressEventArgs { Current = current, Total = total });
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Fortschritt auftritt.
    /// </summary>
    /// <param name="args">Event-Argumente</param>
    protected void OnNotifySubProgress(ProgressEventArgs args)
    {
      _notifySubProgress?.Invoke(this, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Fortschritt auftritt.
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumente</param>
    protected void OnNotifySubProgress(object sender, ProgressEventArgs args)
    {
      _notifySubProgress?.Invoke(sender, args);
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Fortschritt auftritt.
    /// </summary>
    /// <param name="current">Aktueller Fortschritt.</param>
    /// <param name="total">Gesamtzahl Fortschritt.</param>
    protected void OnNotifySubProgress(int current, int total)
    {
      _notifySubProgress?.Invoke(this, new ProgressEventArgs { Current = current, Total = total });
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn ein Fortschritt auftritt.
    /// </summary>
    /// <param name="header">Header des Progress-Footer</param>
    /// <param name="total">Gesamtzahl Fortschritt.</param>
    protected void OnNotifySubProgress(string header, int total)
    {
      // The header is not passed on, so subscribers receive only the total, with Current left at
      // its default.
      _notifySubProgress?.Invoke(this, new ProgressEventArgs { Total = total });
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn eine Nachricht versandt wird
    /// </summary>
    protected virtual void OnUserMessage(string message = "", UserMessageSeverity severity = UserMessageSeverity.Info)
    {
      _userMessage?.Invoke(this, new UserMessageEventArgs(message, severity));
    }

    /// <summary>
    /// Event wird ausgefuehrt, wenn eine Nachricht versandt wird
    /// </summary>
    /// <param name="sender">Sender des Events</param>
    /// <param name="args">Event-Argumenten vom Typ <see cref="UserMessageEventArgs"/></param>
    protected virtual void OnUserMessage(object sender, UserMessageEventArgs args)
    {
      _userMessage?.Invoke(sender, args);
    }

    #endregion

    #region IDisposable APIs

    public void Dispose()
    {
      Dispose(true);

      GC.SuppressFinalize(this);
    }

    protected virtual void Dispose(bool disposing)
    {
      // Repeated calls do nothing. The scope is disposed only once.
      if (_isDisposed) return;

      // The scope is a managed object, so it is disposed only on the explicit path and never on a
      // finalizer path.
      if (disposing)
      {
        _scope?.Dispose();
        _scope = null;
      }


      _isDisposed = true;
    }

    #endregion

    public async ValueTask DisposeAsync()
    {
      // The scope is disposed asynchronously first. Dispose(false) then only marks the instance as
      // disposed, so the scope is not disposed a second time.
      await DisposeAsyncCore();

      Dispose(false);

      GC.SuppressFinalize(this);
    }

    protected virtual async ValueTask DisposeAsyncCore()
    {
      // The null check allows DisposeAsync to follow Dispose, or to be called twice, without
      // error.
      if (_scope is not null)
      {
        await _scope.DisposeAsync();

        _scope = null;
      }
    }


    #region Public properties

    /// <summary>
    /// DB-Verbindungsstring
    /// </summary>
    public string ConnectionString { get; }

    /// <summary>
    /// pzServer-Datenbank (Quelldatenbank)
    /// </summary>
    public Database OrgDatabase { get; }

    /// <summary>
    /// The scope is created lazily from the current global scope on first access and is owned by
    /// this instance. Dispose and DisposeAsync both dispose it and set it to null, so a later
    /// access would open a new scope.
    /// </summary>
    protected virtual ILifetimeScope Scope => _scope ??= ComponentFactory.CurrentScope.BeginLifetimeScope();

    public Guid UserObjectId { get; set; }

    #endregion

    #region Public Methods

    /// <summary>
    /// Start Verarbeitung: Daten aus der Quelldatenbank in
    /// die Zieldatenbank uebertragen
    /// </summary>
    /// <returns>Anzahl uebertragener Datensätze</returns>
    public virtual int Execute() => 0;

    #endregion

    #region Vorbereitung

    public virtual void Initialize() { }

    #endregion

    #region Protected Mehhoden

    /// <summary>
    ///   Sprach-Übersetzungen exportieren
    /// </summary>
    /// <param name="ngTitledEntity">Metadaten-Eigenschaft, welche eine Übersetzungstabelle referenziert</param>
    /// <param name="facade">braraVio-Metadaten</param>
    protected static async Task ExportTranslationsAsync(ITitledEntity ngTitledEntity, ISharedMetadataFacade facade)
    {
      // Entities without a title expression keep their TitleObjectId untouched.
      if (string.IsNullOrEmpty(ngTitledEntity.TitleExpression))
        return;

      string localIdentifier = ParseLegacyIdentifier(ngTitledEntity.TitleExpression);

      await ExportTranslationsAsync(ngTitledEntity, localIdentifier, facade);
    }

    /// <summary>
    /// Sprach-Übersetzungen exportieren
    /// </summary>
    /// <param name="ngTitledEntity">Metadaten-Eigenschaft, welche eine Übersetzungstabelle referenziert</param>
    /// <param name="identifier">Referenz auf Übersetzungstabelle in den alten Metadaten</param>
    /// <param name="facade">braraVio-Metadaten</param>
    protected static async Task ExportTranslationsAsync(ITitledEntity ngTitledEntity, string identifier, ISharedMetadataFacade facade)
    {
      var translations = await facade.GetTranslationByLegacyIdentifierAsync(identifier);
      // Only the first matching translation is used. With no match, TitleObjectId is set to null,
      // which overwrites any earlier value.
      ngTitledEntity.TitleObjectId = translations.FirstOrDefault()?.ReferenceObjectId;
    }

    /// <summary>
    /// The text after the first "(" is cut at the first comma, then quotes become underscores and
    /// outer underscores are removed. Example: T("abc", 1) gives "abc". Without "(", IndexOf
    /// returns -1, so the whole string up to the first comma is used. A null argument throws.
    /// </summary>
    public static string ParseLegacyIdentifier(string legacyIdentifier)
    {
      string[] splitted = legacyIdentifier.Substring(legacyIdentifier.IndexOf("(", StringComparison.Ordinal) + 1).Split(new[] { ',' });

      return splitted.Length >= 1
        ? splitted[0].Trim().Replace("\"", "_").Trim('_')
        : string.Empty;
    }

    /// <summary>
    /// Parse de Properties
    /// </summary>
    /// <param name="ngEntry">Metadaten-Element</param>
    /// <param name="ksProperties">pzServer Properties</param>
    /// <returns></returns>
    protected static int ParseProperties(IEntityWithProperties ngEntry, IEnumerable<Property> ksProperties)
    {
      // Returns 0 for an empty sequence without touching the group. Otherwise the result is the
      // group's total property count after the additions, not the number added here, and 0 if the
      // entry has no PropertyGroup.
      if (ksProperties.Any() == false)
        return 0;

      foreach (Property ksProperty in ksProperties)
        ngEntry.PropertyGroup?.Add(ksProperty.Name, ksProperty.Value);

      return ngEntry.PropertyGroup?.Properties?.Count() ?? 0;
    }

    protected void ParseProperties(IEntityWithProperties ngEntity, braraVio.Interop.Data.Properties ksProperties)
    {
      // Items of other types in the collection are skipped. Properties must not be null here,
      // because Add is called on it directly.
      foreach (object item in ksProperties)
        if (item is braraVio.Interop.Data.Property ksProperty)
          ngEntity.Properties.Add(ksProperty.Name, ksProperty.Value);
    }

    #endregion

    #region Konstruktoren

    protected ExporterBase2(string targetConnectionString)
    {
      ConnectionString = targetConnectionString;
    }


    protected ExporterBase2(string targetConnectionString, Database database) : this(targetConnectionString)
    {
      OrgDatabase = database;
    }

    /// <summary>
    /// UserObjectId is set only by this constructor or the setter. The other constructors leave it
    /// as Guid.Empty.
    /// </summary>
    protected ExporterBase2(string targetConnectionString, Guid userObjectId) : this(targetConnectionString)
    {
      UserObjectId = userObjectId;
    }

    protected ExporterBase2(string targetConnectionString, Guid userObjectId, Database database) : this(targetConnectionString, userObjectId)
    {
      OrgDatabase = database;
    }

    #endregion
  }
}
