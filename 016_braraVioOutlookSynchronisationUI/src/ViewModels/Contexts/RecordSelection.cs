/*
 * Wraps one record and its child records as a selectable item for a record-selection step,
 * supplying display text, a tooltip and tenant visibility. Init must run before any
 * record-dependent member is read, because the record and the step are set only there. Each tenant
 * check opens a COM release pool, finds the record's table by name, locates the record by OID and
 * tests whether the active tenant is permitted. Becoming selected makes this item the step's
 * selected record.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using braraVio.Interop.DbServer;
using braraVio.Outlook.Synchronisation.API.Interfaces.DataAccess.Providers;
using braraVio.Outlook.Synchronisation.API.Interfaces.Managers.Interops;
using braraVio.Outlook.Synchronisation.API.Interfaces.Models.DTO.BraraVio;
using braraVio.Outlook.Synchronisation.API.Interfaces.Services.Factories;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.Commands.Filing;
using braraVio.Outlook.Synchronisation.API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using braraVio.Outlook.Synchronisation.Models.DTO.Serialization;

namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts
{
	internal sealed class RecordSelection : SelectionObject, IRecordSelection<GroupInfo>
	{
		/// <summary>
		/// Set only by Init; OnSelectionChanged writes this item back into it.
		/// </summary>
		private IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> _recordSelectionStep;
		private IRecordInfo<GroupInfo> _record;
		/// <summary>
		/// May be null or empty, and may hold records that are not direct children of this record.
		/// </summary>
		private IList<IRecordInfo<GroupInfo>> _childRecords;
		private readonly IInstanceFactory _factory;

		public event EventHandler CanFocusChanged;

		public RecordSelection(ISessionProvider sessionProvider, IFocusRecordCommand focusRecordCommand, IInstanceFactory factory)
		{
			SessionProvider = sessionProvider;
			FocusRecordCommand = focusRecordCommand;
			// Points the focus command at this item, so FocusTable and RecordOid supply its
			// target.
			FocusRecordCommand.FocusableObject = this;
			_factory = factory;
		}

		public ISessionProvider SessionProvider { get; }

		public IFocusRecordCommand FocusRecordCommand { get; }

		public string ItemExpression
		{
			get
			{
				// Example: if the children include one whose parent OID equals this OID, the text
				// is "[+] Name". If children exist but none match, it gets five leading spaces.
				// With no children, it is the plain expression.
				if (_childRecords != null && _childRecords.Count > 0)
				{
					if (!HasTreeViewChildren)
					{
						return "     " + _record.ItemExpression;
					}
					return "[+] " + _record.ItemExpression;
				}
				return _record.ItemExpression;
			}
		}

		public IRecordInfo<GroupInfo> RecordInfo => _record;

		public string ToolTipText
		{
			get
			{
				// A matching record shows its display text; otherwise the record is looked up a
				// second time.
				if (IsTenantMatching)
				{
					return ItemExpression;
				}
				using IComReleasePool comReleasePool = _factory.Create<IComReleasePool>();
				Tables tables = comReleasePool.Infuse(SessionProvider.BackgroundSession.Tables);
				Table table = comReleasePool.Infuse(tables[_record.TableName]);
				// A record that can no longer be found gets a "no longer present" message instead
				// of the tenant list.
				if (!table.FindOid(_record.RecordOid, OrgDbNavEnum.orgDbLockBehavior))
				{
					return "Dieser Datensatz ist nicht mehr vorhanden.";
				}
				PermittedTenants permittedTenants = comReleasePool.Infuse(table.Tenants);
				// The join runs inside the using scope, so every tenant wrapped into the pool is
				// read before the pool is disposed.
				return "Dieser Datensatz ist für den aktiven Mandanten nicht sichtbar." + Environment.NewLine + "Berechtigte Mandanten: " + string.Join(", ", permittedTenants.OfType<Tenant>().Select(delegate (Tenant x)
				{
					return comReleasePool.Infuse(x)[OrgDbDisplayNameEnum.orgDbDisplayName];
				}));
			}
		}

		public bool IsTenantMatching
		{
			get
			{
				using IComReleasePool comReleasePool = _factory.Create<IComReleasePool>();
				Tables tables = comReleasePool.Infuse(SessionProvider.BackgroundSession.Tables);
				Tenant tenant = comReleasePool.Infuse(tables.ActiveTenant);
				Table table = comReleasePool.Infuse(tables[_record.TableName]);
				// A missing record counts as not matching the active tenant.
				if (!table.FindOid(_record.RecordOid, OrgDbNavEnum.orgDbLockBehavior))
				{
					return false;
				}
				return comReleasePool.Infuse(table.Tenants).IsMember(tenant);
			}
		}

		public bool IsHidden => _record.IsHidden;

		public bool HasTreeViewChildren
		{
			get
			{
				if (_childRecords == null || _childRecords.Count == 0)
				{
					return false;
				}
				// Only direct children count, compared by parent OID.
				return _childRecords.Any((IRecordInfo<GroupInfo> x) => x.ParentRecordOid == _record.RecordOid);
			}
		}

		public ISelectionStep Source => _recordSelectionStep;

		/// <summary>
		/// Focusing is never blocked.
		/// </summary>
		public Func<bool> CanFocusCallback => () => true;

		public string RecordOid => _record.RecordOid;

		public string FocusTable => _record.TableName;

		public void Init(object recordSelectionStep, IRecordInfo<GroupInfo> recordInfo, IList<IRecordInfo<GroupInfo>> childRecords)
		{
			// Only the step's type is checked; a wrong type throws ArgumentException naming the
			// expected type.
			if (!(recordSelectionStep is IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration> recordSelectionStep2))
			{
				throw new ArgumentException("Expected parameter of type " + typeof(IRecordSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>).FullName, "recordSelectionStep");
			}
			_recordSelectionStep = recordSelectionStep2;
			_record = recordInfo;
			_childRecords = childRecords;
		}

		public void Detach()
		{
			this.FocusRecordCommand?.Detach();
		}

		public void OnCanFocusChanged()
		{
			this.CanFocusChanged?.Invoke(this, EventArgs.Empty);
		}

		protected override void OnSelectionChanged(EventArgs e)
		{
			base.OnSelectionChanged(e);
			// The base handler runs first. Any exception from setting the selected record is
			// swallowed, so a failing step cannot break the selection change.
			try
			{
				if (IsSelected)
				{
					_recordSelectionStep.SelectedRecord = this;
				}
			}
			catch (Exception)
			{
			}
		}
	}
}
