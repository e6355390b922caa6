using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;

namespace braraVio.AddOns.TaskManager.Model
{
    /// <summary>
    /// Seven weekday flags; every setter refuses to clear the last remaining
    /// selected day.
    /// </summary>
    public class Weekdays : INotifyPropertyChanged
    {
        #region public members

        [XmlIgnore]
        public IList<System.DayOfWeek> SelectedWeekdays
        {
            get
            {
                var tmp = new List<System.DayOfWeek>();
                if (Sunday) tmp.Add(System.DayOfWeek.Sunday);
                if (Monday) tmp.Add(System.DayOfWeek.Monday);
                if (Tuesday) tmp.Add(System.DayOfWeek.Tuesday);
                if (Wednesday) tmp.Add(System.DayOfWeek.Wednesday);
                if (Thursday) tmp.Add(System.DayOfWeek.Thursday);
                if (Friday) tmp.Add(System.DayOfWeek.Friday);
                if (Saturday) tmp.Add(System.DayOfWeek.Saturday);
                return tmp;
            }

            // Only sets flags to true; days missing from the list keep their current value, and an
            // empty list changes nothing.
            set
            {
                foreach (var weekday in value)
                {
                    switch (weekday)
                    {
                        case System.DayOfWeek.Sunday:
                            Sunday = true;
                            break;

                        case System.DayOfWeek.Monday:
                            Monday = true;
                            break;

                        case System.DayOfWeek.Tuesday:
                            Tuesday = true;
                            break;

                        case System.DayOfWeek.Wednesday:
                            Wednesday = true;
                            break;

                        case System.DayOfWeek.Thursday:
                            Thursday = true;
                            break;

                        case System.DayOfWeek.Friday:
                            Friday = true;
                            break;

                        case System.DayOfWeek.Saturday:
                            Saturday = true;
                            break;

                        default:
                            break;
                    }
                }
            }
        }

        private bool _sunday;

        public bool Sunday
        {
            get { return _sunday; }

            set
            {
                if (value != _sunday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _sunday = value;
                    OnPropertyChanged("Sunday");
                }
            }
        }

        private bool _monday;

        public bool Monday
        {
            get { return _monday; }

            set
            {
                if (value != _monday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _monday = value;
                    OnPropertyChanged("Monday");
                }
            }
        }

        private bool _tuesday;

        public bool Tuesday
        {
            get { return _tuesday; }

            set
            {
                if (value != _tuesday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _tuesday = value;
                    OnPropertyChanged("Tuesday");
                }
            }
        }

        private bool _wednesday;

        public bool Wednesday
        {
            get { return _wednesday; }

            set
            {
                if (value != _wednesday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _wednesday = value;
                    OnPropertyChanged("Wednesday");
                }
            }
        }

        private bool _thursday;

        public bool Thursday
        {
            get { return _thursday; }

            set
            {
                if (value != _thursday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _thursday = value;
                    OnPropertyChanged("Thursday");
                }
            }
        }

        private bool _friday;

        public bool Friday
        {
            get { return _friday; }

            set
            {
                if (value != _friday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _friday = value;
                    OnPropertyChanged("Friday");
                }
            }
        }

        private bool _saturday;

        public bool Saturday
        {
            get { return _saturday; }

            set
            {
                if (value != _saturday)
                {
                    //If there is only one day selected, the value cannot be set to false
                    if (SelectedWeekdays.Count == 1 && !value) return;

                    _saturday = value;
                    OnPropertyChanged("Saturday");
                }
            }
        }
        
        [XmlIgnore]
        public static Weekdays AllDays
        {
            get
            {
                // Days are set true one by one, so the last-day guard never applies while
                // building.
                return new Weekdays
                {
                    Sunday = true,
                    Monday = true,
                    Thursday = true,
                    Wednesday = true,
                    Tuesday = true,
                    Friday = true,
                    Saturday = true
                };
            }
        }

        [XmlIgnore]
        public static Weekdays WorkDays
        {
            get
            {
                return new Weekdays
                {
                    Monday = true,
                    Thursday = true,
                    Wednesday = true,
                    Tuesday = true,
                    Friday = true
                };
            }
        }

        [XmlIgnore]
        public static Weekdays Weekend
        {
            get
            {
                return new Weekdays
                {
                    Sunday = true,
                    Saturday = true
                };
            }
        }


        #endregion

        /*REMARKS: This implementation is NOT needed to check if DB's id is correct because
         this object is not part of the database!*/
        #region public members

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        #region Equals and GetHashCode implementation

        /// <summary>
        /// Two instances are equal when all seven flags match.
        /// </summary>
        public override bool Equals(object obj)
        {
            var other = obj as Weekdays;
            if (other == null) return false;

            return Equals(other);
        }

        public override int GetHashCode()
        {
            // Uses the reference hash, so two equal instances usually hash differently and do not
            // match as dictionary keys.
            return base.GetHashCode();
        }

        /*REMARKS: The collection 'SelectedWeekdays' is not used at the comparison because 
         it is created when the properties are / must be checked!*/
        #endregion

        #region private members

        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null) PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Compares the flags directly, since SelectedWeekdays is rebuilt on every read.
        /// </summary>
        private bool Equals(Weekdays other)
        {
            if (!Sunday.Equals(other.Sunday)) return false;
            if (!Monday.Equals(other.Monday)) return false;
            if (!Thursday.Equals(other.Thursday)) return false;
            if (!Wednesday.Equals(other.Wednesday)) return false;
            if (!Tuesday.Equals(other.Tuesday)) return false;
            if (!Friday.Equals(other.Friday)) return false;
            if (!Saturday.Equals(other.Saturday)) return false;

            return true;
        }

        #endregion
    }
}
