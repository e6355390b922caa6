/*
 * Holds the search profiles that are persisted by XML serialization and tracks which one is
 * current. Config owns the profile list. Setting Current first raises a cancelable changing event,
 * then moves the IsSelected flag from the old profile to the new one and raises PropertyChanged.
 * The Load methods pick a profile by its persisted selection flag or by a fixed name, and fall
 * back to the first profile with cancellation switched off. Each Profile holds table profiles, and
 * each table profile holds per-column select, search and phonetic flags.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;

namespace braraVio.Search.Config
{
    [Serializable]
    public class ColumnProfile
    {
        /// <summary>
        /// DefaultValue lets XmlSerializer leave the element out when the flag is false, and a
        /// missing element reads back as false.
        /// </summary>
        [DefaultValue(false)]
        public bool Select { get; set; }

        [DefaultValue(false)]
        public bool Search { get; set; }

        [DefaultValue(false)]
        public bool UsePhonetic { get; set; }

        public string Name { get; set; }
    }

    [Serializable]
    public class Config : INotifyPropertyChanged
    {
        /// <summary>
        /// The handler receives the old and the new profile and can stop the change by setting
        /// Handled on the arguments.
        /// </summary>
        public delegate void CancelablePropertyChangingEventhandler(object sender, CancelablePropertyChangingEventArgs<Profile> e);

        public SmartCollection<Profile> Profiles { get; set; } = new SmartCollection<Profile>();

        /// <summary>
        /// The current profile is not stored itself; the serialized IsSelected flag on each Profile
        /// is what LoadCurrent uses to restore it.
        /// </summary>
        [NonSerialized]
        private Profile _current;
        /// <summary>
        /// Set only for the length of a fallback assignment in the Load methods, so that no handler
        /// can veto it.
        /// </summary>
        private bool _notCancelable;

        public Profile Current
        {
            get { return _current; }
            set
            {
                // Assigning the profile that is already current raises no events at all.
                if (value == _current)
                {
                    return;
                }
                // A handler that sets Handled cancels the switch, and Current keeps its old value
                // without a PropertyChanged event.
                if (!_notCancelable)
                {
                    CancelablePropertyChangingEventArgs<Profile> args = new CancelablePropertyChangingEventArgs<Profile>("Current", _current, value);
                    OnPropertyChangingEventHandler(args);
                    if (args.Handled)
                    {
                        return;
                    }
                }
                // Only the outgoing and the incoming profile are touched, so other profiles that
                // were loaded with IsSelected true keep that flag.
                if (_current != null)
                {
                    _current.IsSelected = false;
                }
                _current = value;
                if (_current != null)
                {
                    _current.IsSelected = true;
                }
                OnPropertyChanged();
            }
        }

        public void LoadCurrent()
        {
            // The first profile whose persisted IsSelected is true wins. If a handler cancels
            // this, Current keeps its previous value, and the fallback below runs only when that
            // value is null.
            Current = Profiles.FirstOrDefault(x => x.IsSelected);
            // Example: three profiles, none of them selected, and Current null; the search yields
            // null, so the first profile is forced in without asking any handler.
            if (Current == null && Profiles.Any())
            {
                _notCancelable = true;
                Current = Profiles.First();
                _notCancelable = false;
            }
        }

        public void LoadDefault()
        {
            // The name is compared with ==, so the asterisk is a literal part of the profile name
            // and not a wildcard.
            Current = Profiles.FirstOrDefault(x => x.Name == "Alles*");
            if (Current == null && Profiles.Any())
            {
                _notCancelable = true;
                Current = Profiles.First();
                _notCancelable = false;
            }
        }

        public void LoadPhoneNumber()
        {
            // This uses the same exact-name lookup and first-profile fallback as LoadDefault.
            Current = Profiles.FirstOrDefault(x => x.Name == "Telefonnummer*");
            if (Current == null && Profiles.Any())
            {
                _notCancelable = true;
                Current = Profiles.First();
                _notCancelable = false;
            }
        }
        #region Event

        public event PropertyChangedEventHandler PropertyChanged;

        public event CancelablePropertyChangingEventhandler CancelablePropertyChanging;

        private void OnPropertyChanged([CallerMemberName]string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }

        private void OnPropertyChangingEventHandler(CancelablePropertyChangingEventArgs<Profile> e)
        {
            CancelablePropertyChanging?.Invoke(this, e);
        }
        #endregion
    }

    [Serializable]
    public class Profile
    {
        /// <summary>
        /// The initializer and DefaultValue agree on -1, so an Id of -1 is left out of the XML and
        /// reads back as -1.
        /// </summary>
        [DefaultValue(-1)]
        public int Id { get; set; } = -1;

        private bool _isSelected;
        private bool _isHidden;

        public string Name { get; set; }
        /// <summary>
        /// Owner, IsShared, IsHidden and Shares are XmlIgnore, so after deserialization they hold
        /// their initializer values: null, false, false and an empty Share.
        /// </summary>
        [XmlIgnore]
        public string Owner { get; set; }
        [XmlIgnore]
        public bool IsShared { get; set; }

        [XmlIgnore]
        public bool IsHidden
        {
            get { return _isHidden; }
            set
            {
                if (value == _isHidden)
                {
                    return;
                }
                _isHidden = value;
                OnPropertyChanged();
            }
        }

        [XmlIgnore]
        public Share Shares = new Share();

        public List<TableProfile> TableProfiles { get; set; } = new List<TableProfile>();

        /// <summary>
        /// Unlike the fields above, this flag is serialized, which is what lets LoadCurrent find
        /// the last selected profile again.
        /// </summary>
        [DefaultValue(false)]
        public bool IsSelected
        {
            get { return _isSelected; }
            set
            {
                if (value == _isSelected)
                {
                    return;
                }
                _isSelected = value;
                OnPropertyChanged();
            }
        }

        #region Events
        public event PropertyChangedEventHandler PropertyChanged;


        private void OnPropertyChanged([CallerMemberName]string prop = "")
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(prop));
        }
        #endregion
    }

    [Serializable]
    public class FavoritesConfig
    {
        [DefaultValue(-1)]
        public int Id { get; set; } = -1;

        public List<string> Favorites { get; set; } = new List<string>();
    }

    public class Share
    {
        public List<string> Users { get; set; } = new List<string>();
        public List<string> Groups { get; set; } = new List<string>();
    }

    [Serializable]
    public class TableProfile
    {
        public string Name { get; set; }

        public List<ColumnProfile> ColumnProfiles { get; set; } = new List<ColumnProfile>();

        [DefaultValue(false)]
        public bool Search { get; set; } = false;
    }
}
