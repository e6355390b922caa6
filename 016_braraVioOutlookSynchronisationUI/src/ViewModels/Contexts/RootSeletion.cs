/*
 * Wraps one candidate root record for the root selection step and answers display questions about
 * it against the database sessions. `Init` binds the record and owning step and takes the session
 * provider from the step's `ContextFactory`, so it must run before any other member is used. The
 * tenant check and tooltip look the record up in the background session, passing each COM object
 * through a release pool that is disposed when the getter ends. `RootItemExpression` climbs the
 * table hierarchy to its top parent and caches that root record's label. Becoming selected pushes
 * this instance into the step's `SelectedMatch`.
 */
namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts;

using System;
using System.ComponentModel;
using System.Linq;
using API.Interfaces.DataAccess.Providers;
using API.Interfaces.Managers.Interops;
using API.Interfaces.Models.DTO.BraraVio;
using API.Interfaces.Services.Factories;
using API.Interfaces.UIInfrastructure.Commands.Filing;
using API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using Common.Helpers.Extensions.BraraVio;
using Interop.DbServer;
using Models.DTO.Serialization;

internal sealed class RootSeletion : SelectionObject, IRootSeletion<GroupInfo>
{
    private readonly IInstanceFactory _factory;

    private IRecordInfo<GroupInfo> _record;
    private IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> _rootSelectionStep;
    private ISessionProvider _sessionProvider;

    /// <summary>
    /// Null means not yet computed; an empty result is cached as well, so the lookup runs at most
    /// once per instance.
    /// </summary>
    private string _rootItemExpression;

    public RootSeletion (IFocusRecordCommand focusRecordCommand, IInstanceFactory factory)
	{
		this._factory = factory;
		FocusRecordCommand = focusRecordCommand;
	}

	public IFocusRecordCommand FocusRecordCommand { get; }

	public ISessionProvider SessionProvider => this._sessionProvider;

	public event EventHandler CanFocusChanged;

	public string ToolTipText
	{
		get
		{
			// A visible record just shows its expression; otherwise the text explains why it
			// cannot be used.
			if (this.IsTenantMatching)
			{
				return this.ItemExpression;
			}

			if (string.IsNullOrEmpty (this._record.RecordOid))
			{
				return string.Empty;
			}

			// Every COM object fetched below goes through this pool, and the `finally` block
			// disposes it even when a lookup throws.
			var pool = this._factory.Create<IComReleasePool> ();
			try
			{
				var tables = pool.Infuse (this._sessionProvider.BackgroundSession.Tables);
				var table = pool.Infuse (tables[this._record.TableName]);
				// Finding the OID while the tenant check failed means the record exists but
				// belongs to other tenants. Not finding it means the record was removed.
				if (table.FindOid (this._record.RecordOid))
				{
					var permittedTenants = pool.Infuse (table.Tenants);

					var quoted = permittedTenants.OfType<Tenant> ().Select (x => pool.Infuse (x).DisplayName);
					// Joining yields an empty list text when the record lists no tenants.
					var tenantNames = string.Join (", ", quoted);

					return $"Dieser Datensatz ist für den aktiven Mandanten nicht sichtbar.{Environment.NewLine}Berechtigte Mandanten: {tenantNames}";
				}

				return "Der Datensatz ist nicht mehr vorhanden.";
			}
			finally
			{
				pool?.Dispose ();
			}
		}
	}

	public bool IsTenantMatching
	{
		get
		{
			// A record without an OID is treated as visible, with no database lookup.
			if (string.IsNullOrEmpty (this._record.RecordOid))
			{
				return true;
			}

			using var pool = this._factory.Create<IComReleasePool> ();

			var tables       = pool.Infuse (this._sessionProvider.Session.Tables);
			pool.Infuse (tables.ActiveTenant);

			// Membership is tested against the background session's active tenant; a record that
			// cannot be found counts as not matching.
			tables = pool.Infuse (this._sessionProvider.BackgroundSession.Tables);
			var background = pool.Infuse (tables.ActiveTenant);

			var table = pool.Infuse (tables[this._record.TableName]);
			if (table.FindOid (this._record.RecordOid))
			{
				return pool.Infuse (table.Tenants).IsMember (background);
			}

			return false;
		}
	}

	public string RootItemExpression
	{
		get
		{
			if (this._rootItemExpression == null)
			{
				// Example: a table C whose parent is B, whose parent is A, gives root A. If the
				// record's own table is already the root, the result is empty.
				var table = this._rootSelectionStep.ContextFactory.StructuredTableProvider.GetTable (this._record.TableName);
				var root  = this.GetRoot (table);
				if (root.Name == table.Name)
				{
					this._rootItemExpression = string.Empty;
					return         this._rootItemExpression;
				}

				var db = this.SessionProvider.BackgroundSession;
				using var pool = this._factory.Create<IComReleasePool> ();

				var tables = pool.Infuse (db.Tables);
				var records = pool.Infuse (tables[table.Name]);
				if (records.FindOid (this._record.RecordOid))
				{
					// Finding the record has moved the master tables onto its masters, so the root
					// table stands on the root record.
					this._rootItemExpression = pool.Infuse (pool.Infuse (tables[root.Name]).GetRecordLabelPrq ()).Evaluate (default (OrgDbFieldEvalModesEnum)) as string;
				}
				else
				{
					this._rootItemExpression = string.Empty;
				}
			}

			return this._rootItemExpression;
		}
	}


    public string ItemName => this._record.ItemName;

    public string ItemExpression => this._record.ItemExpression;

    public IRecordInfo<GroupInfo> RecordInfo => this._record;

    public string TableName => this._record.TableName;

    public string RecordOid => this._record.RecordOid;

    public ISelectionStep Source => this._rootSelectionStep;

    /// <summary>
    /// Always true, so `OnCanFocusChanged` always raises `CanFocusChanged` when it has subscribers.
    /// </summary>
    public Func<bool> CanFocusCallback => () => true;

    public string FocusTable => this._record.TableName;

    public void Init (IRecordInfo<GroupInfo> record, object rootSelectionStepObject)
    {
	    this._record = record;

	    // `_record` is assigned before this check, so it stays set even when the argument is
	    // rejected.
	    if (!(rootSelectionStepObject is IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> rss))
	    {
		    throw new ArgumentException ("Parameter rootSelectionStepObject must be of type "
		                               + $"{typeof (IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>).FullName}");
	    }

	    this._rootSelectionStep   = rss;
	    // The step's `ContextFactory` must already be set, or this dereference fails.
	    this._sessionProvider     = rss.ContextFactory.SessionProvider;
	    FocusRecordCommand.FocusableObject = this;
    }

    public void Detach () => FocusRecordCommand?.Detach ();

    public void OnCanFocusChanged ()
    {
	    if (this.CanFocusCallback != null)
	    {
		    CanFocusChanged?.Invoke (this, EventArgs.Empty);
	    }
    }

    protected override void OnSelectionChanged (EventArgs e)
    {
		base.OnSelectionChanged (e);

		// Only selection propagates; deselecting leaves the step's `SelectedMatch` unchanged.
		// Setting it makes the step rebuild the steps that follow.
		if (this.IsSelected)
		{
			this._rootSelectionStep.SelectedMatch = this;
		}
    }

	private ITableInfo<SearchConfiguration, ImportConfiguration> GetRoot (ITableInfo<SearchConfiguration, ImportConfiguration> table)
	{
		// Follows `Parent` links until one is null; a table with no parent is returned as its own
		// root.
		var root = table;
		while (true)
		{
			if (root.Parent == null)
			{
				return root;
			}

			root = root.Parent;
		}
	}
}
