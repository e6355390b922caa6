using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace braraVio.Search.Application.Model
{
	/// <summary>
	/// Debugger shows the column name and whether the current user can read it, so permission
	/// checks can be read at a glance while debugging.
	/// </summary>
	[DebuggerDisplay("{Name} r:{CanRead}")]
	public class ColumnModel : INotifyPropertyChanged
	{
		private bool _search;
		private bool _select;
		private bool _usePhonetic;

		public bool Search
		{
			get => _search;
			set
			{
				// The equality guard raises PropertyChanged only on a real change, so repeated
				// assignments do not trigger bindings again.
				if (value == _search) return;
				_search = value;
				OnPropertyChanged();
			}
		}

		public bool Select
		{
			get => _select;
			set
			{
				if (value == _select) return;
				_select = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Use Phonetic search
		/// </summary>
		public bool UsePhonetic
		{
			get => _usePhonetic;
			set
			{
				if (value == _usePhonetic) return;
				_usePhonetic = value;
				OnPropertyChanged();
			}
		}

		/// <summary>
		/// Copies every property that has a setter, including internal setters, through reflection.
		/// The PropertyChanged handlers are not copied, so the clone starts with no subscribers.
		/// </summary>
		public ColumnModel Copy()
		{
			var clone = new ColumnModel();
			foreach (var property in typeof(ColumnModel).GetProperties())
				if (property.SetMethod != null)
					property.SetValue(clone, property.GetValue(this));
			return clone;
		}

		/// <summary>
		/// Column is considered large if max lenght exceeds 300
		/// </summary>
		public bool IsLargeField => this.MaxLenght > 300;

		public string Name { get; internal set; } //get Name of SQL Column

		public string Table { get; internal set; } //get table of sql column

		public string TypeString { get; internal set; } //get the sql type string of the column

		public SQLFieldType Type { get; internal set; } //get type of sql column

		/// <summary>
		/// is column a unique column
		/// </summary>
		public bool IsUnique { get; internal set; }

		/// <summary>
		/// does the column have a full text index associated with it
		/// </summary>
		public bool HasFullTextIndex { get; internal set; }

		/// <summary>
		/// Is column Readable by the current user
		/// </summary>
		public bool CanRead { get; internal set; }

		/// <summary>
		/// is column writable by the user
		/// </summary>
		public bool CanWrite { get; internal set; }
		public bool IsDocumentColumn { get; internal set; }
		public bool IsOrgGroupPermissionColumn { get; internal set; }
		public bool IsOrgUserPermissionColumn { get; internal set; }
		public bool IsPrimaryKey { get; internal set; }
		public int MaxLenght { get; internal set; }

		/// <summary>
		/// Phonetic matching is offered only for string columns shorter than 50 characters. A
		/// string column with MaxLenght 50 or more does not qualify.
		/// </summary>
		public bool CanUsePhonetic => this.Type == SQLFieldType.String && this.MaxLenght < 50;

		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// CallerMemberName fills in the calling property's name, so setters can call this without
		/// naming themselves.
		/// </summary>
		public void OnPropertyChanged([CallerMemberName] string prop = "")
		{
			this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
		}
	}

	[Serializable]
	public class ColumnPermission
	{
		public string Name { get; set; }
		public bool Exclude { get; set; }
		public bool DisplayMember { get; set; }
		/// <summary>
		/// Group names this permission entry applies to.
		/// </summary>
		public List<string> Groups { get; set; }

	}
	
}
