/*
 * Holds the monthly repeat mode as two flags, DayOfMonth and DayOfWeek, that each setter keeps
 * opposite, and reports changes to the owning schedule through PropertyChanged.
 */
using System;
using System.ComponentModel;

namespace braraVio.AddOns.TaskManager.Model
{
    public class RepeatBy : INotifyPropertyChanged
    {
        private bool _dayOfMonth;
        public bool DayOfMonth
        {
            get { return _dayOfMonth; }
            set
            {
                if (_dayOfMonth == value)
                    return;

                _dayOfMonth = value;
                // The other flag is written through its field, so only DayOfMonth is raised and
                // listeners must treat the event as a change to both flags.
                _dayOfWeek = !_dayOfMonth;
                OnPropertyChanged("DayOfMonth");
            }
        }

        private bool _dayOfWeek;
        public bool DayOfWeek
        {
            get { return _dayOfWeek; }
            set
            {
                if (_dayOfWeek == value)
                    return;

                _dayOfWeek = value;
                _dayOfMonth = !_dayOfWeek;
                OnPropertyChanged("DayOfWeek");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
