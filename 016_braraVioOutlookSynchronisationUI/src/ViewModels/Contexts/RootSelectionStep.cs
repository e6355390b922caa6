/*
 * Holds the list of candidate root records for a selection chain and turns the chosen one into the
 * next step. `Init` stores the records, and `OnCreated` builds one match per record. Both `Init`
 * and the `ContextFactory` assignment must come before `OnCreated`, because each match reads
 * `ContextFactory` during its own `Init`. Setting `SelectedMatch` raises property and focus
 * notifications. It then drops every step after this one from `ClassicView` and appends a fresh
 * location selector as `Next`.
 */
namespace braraVio.Outlook.Synchronisation.UIInfrastructure.ViewModels.Contexts;

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using API.Interfaces.Models.DTO.BraraVio;
using API.Interfaces.Services.Factories;
using API.Interfaces.UIInfrastructure.Commands.Filing;
using API.Interfaces.UIInfrastructure.ViewModels.Contexts;
using Common.Helpers.Extensions.System;
using Models.DTO.Serialization;

internal class RootSelectionStep : SelectionStep, IRootSelectionStep<GroupInfo, SearchConfiguration, ImportConfiguration>
{
	/// <summary>
	/// Written by a match's `OnSelectionChanged` when that match becomes selected, so user
	/// selection flows back into this setter.
	/// </summary>
	private IRootSeletion<GroupInfo> _selectedMatch;
	private IEnumerable<IRecordInfo<GroupInfo>> _records;
	/// <summary>
	/// Exposed to bindings through `Matches`. It is refilled in place rather than replaced, so
	/// subscribers stay attached, and each change re-raises `HasMatches`.
	/// </summary>
	private readonly ObservableCollection<IRootSeletion<GroupInfo>> _matches;

	protected readonly IInstanceFactory Factory;

	public RootSelectionStep (IInstanceFactory factory, IFocusRecordCommand focusRecordCommand)
	{
		Factory = factory;
		FocusRecordCommand = focusRecordCommand;
		this._matches = new ObservableCollection<IRootSeletion<GroupInfo>>();
		this._matches.CollectionChanged += OnMatchesCollectionChanged;

		// Registers this step as the command's target; the command's `CanFocusCallback`,
		// `RecordOid` and `FocusTable` all read through `SelectedMatch`.
		this.FocusRecordCommand.FocusableObject = this;
	}

	public IContextFactory<GroupInfo, SearchConfiguration, ImportConfiguration> ContextFactory { get; set; }

	public IStepComposer ClassicView { get; set; }

	public IFocusRecordCommand FocusRecordCommand { get; }

	public bool HasMatches => this._matches.Any ();

	public event EventHandler SelectedMatchChanged;

	public string SelectedMatchTable => this.SelectedMatch != null ? this.SelectedMatch.TableName : string.Empty;

	public string SelectedMatchPrefix => this.SelectedMatch != null ? "Fundstelle: " : string.Empty;

	public string SelectedMatchText => this.SelectedMatch != null ? this.SelectedMatch.ItemExpression : "Fundstelle auswählen ...";

	public IRootSeletion<GroupInfo> SelectedMatch
	{
		get => this._selectedMatch;
		set
		{
			// Reassigning the current match returns here, so the following steps are not rebuilt
			// and no notifications repeat.
			if (this._selectedMatch == value)
			{
				return;
			}

			this._selectedMatch = value;
			OnPropertyChanged (() => this.SelectedMatch);
			OnPropertyChanged (() => this.SelectedMatchTable);
			OnPropertyChanged (() => this.SelectedMatchText);
			OnPropertyChanged (() => this.SelectedMatchPrefix);

			try
			{
				OnSelectedMatchChanged ();
			}
			catch (Exception)
			{
			}
		}
	}

	public IList<IRootSeletion<GroupInfo>> Matches => this._matches;

	public event EventHandler CanFocusChanged;

	public Func<bool> CanFocusCallback => () => this.SelectedMatch != null;

	/// <summary>
	/// `RecordOid` and `FocusTable` dereference `SelectedMatch` directly, so they are only
	/// meaningful while `CanFocusCallback` returns true.
	/// </summary>
	public string RecordOid => this.SelectedMatch.RecordOid;

	public string FocusTable => this.SelectedMatch.TableName;

	public void Init (IEnumerable<IRecordInfo<GroupInfo>> records = null) =>
		this._records = records ?? new List<IRecordInfo<GroupInfo>> ();

	public virtual void OnCreated ()
	{
		try
		{
			// Clearing both links makes this the first step of the chain; the matches are appended
			// only after it is expanded.
			this.Previous = null;
			this.Next     = null;
			IsExpanded    = true;

			this._matches.AddRange (GenerateMatches ());
		}
		catch (Exception)
		{
		}
	}

	public void Reset ()
	{
		try
		{
			// Removes the later steps and rebuilds the matches from the same records;
			// `SelectedMatch` itself keeps its old value.
			ClassicView.RemoveStepsAfter (this);
			this.RefreshMatches ();
		}
		catch (Exception)
		{
		}
	}

	protected override void DisposeManaged ()
	{
		base.DisposeManaged ();

		try
		{
			// Every match releases its own focus command before this step releases its own.
			this.Matches?.ForEach (x => x.Detach ());
			FocusRecordCommand?.Detach ();
		}
		catch (Exception)
		{
		}
	}

	/// <summary>
	/// Creates one match per record, in record order. Each match is initialised with this step so
	/// it can reach `ContextFactory` and write `SelectedMatch` back.
	/// </summary>
	protected virtual IList<IRootSeletion<GroupInfo>> GenerateMatches () =>
		new ObservableCollection<IRootSeletion<GroupInfo>> (this._records
		                                                        .Select (x =>
		                                                         {
			                                                         var root = this.Factory.Create<IRootSeletion<GroupInfo>> ();
			                                                         root.Init (x, this);

			                                                         return root;
		                                                         })
		                                                        .ToList ());

	protected void RefreshMatches ()
	{
		this._matches.Clear ();
		this._matches.AddRange (GenerateMatches ());
	}

	private void OnMatchesCollectionChanged (object sender, EventArgs e) => OnPropertyChanged (() => this.HasMatches);

	private void OnSelectedMatchChanged ()
	{
		SelectedMatchChanged?.Invoke (this, EventArgs.Empty);

		try
		{
			OnCanFocusChanged ();

			// Dropping the old following steps first makes a new selection replace the chain
			// instead of extending it. The new location selector is added to `Steps`, initialised,
			// and only then linked as `Next`.
			ClassicView.RemoveStepsAfter (this);

			var location = this.ContextFactory.CreateLocationSelector (this, ClassicView);
			ClassicView.Steps.Add (location);

			location.Initialize ();
			this.Next = location;
		}
		catch (Exception)
		{
		}
	}

	private void OnCanFocusChanged () => this.CanFocusChanged?.Invoke (this, EventArgs.Empty);
}
