/*
 * Extends OrgDbInstance with change notification so WPF bindings refresh when a value changes.
 * Each overridden property setter returns early when the new value equals the current one.
 * Otherwise it writes to the base property and calls OnPropertyChanged, which raises
 * PropertyChanged with the setter's own property name. Getters only pass through to the base
 * class.
 */
using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;

using braraVio.DataConnect.Data;

namespace braraVio.PortalConnector.Model {
    public class OrgDbInstanceModel : braraVio.PortalConnector.Contracts.Model.OrgDbInstance, INotifyPropertyChanged {
        /// <summary>
        /// Backing delegate for PropertyChanged; the explicit add and remove accessors route
        /// subscriptions here.
        /// </summary>
        private event System.ComponentModel.PropertyChangedEventHandler _propertyChanged;
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged {
            add { _propertyChanged += value; }
            remove { _propertyChanged -= value; }
        }

        protected virtual void OnPropertyChanged([CallerMemberName]string propertyName = null) {
            // Copying to a local means a handler removed after the null check cannot cause a null
            // call. Setting Name from "A" to "B" raises with propertyName "Name", supplied by
            // CallerMemberName.
            PropertyChangedEventHandler handler = _propertyChanged;
            if (handler != null) {
                handler(this, new PropertyChangedEventArgs(propertyName));
            }
        }
        public override bool IsDisabled
        {
            get
            {
                return base.IsDisabled;
            }

            set
            {
                // Assigning the current value raises nothing; the event follows the base write, so
                // handlers read the new value.
                if (value == base.IsDisabled)
                    return;

                base.IsDisabled = value;
                OnPropertyChanged();
            }
        }
        public override string Name
        {
            get
            {
                return base.Name;
            }

            set
            {
                // String == compares contents: "x" to "x" raises nothing, while null to an empty
                // string raises.
                if (value == base.Name)
                    return;

                base.Name = value;
                OnPropertyChanged();
            }
        }
        public override string OdbPath
        {
            get
            {
                return base.OdbPath;
            }

            set
            {
                if (value == base.OdbPath)
                    return;

                base.OdbPath = value;
                OnPropertyChanged();
            }
        }
        public override Guid Oid
        {
            get
            {
                return base.Oid;
            }

            set
            {
                if (value == base.Oid)
                    return;

                base.Oid = value;
                OnPropertyChanged();
            }
        }
        public override string ServerVersion
        {
            get
            {
                return base.ServerVersion;
            }

            set
            {
                if (value == base.ServerVersion)
                    return;

                base.ServerVersion = value;
                OnPropertyChanged();
            }
        }
        public override int UniqueId
        {
            get
            {
                return base.UniqueId;
            }

            set
            {
                if (value == base.UniqueId)
                    return;

                base.UniqueId = value;
                OnPropertyChanged();
            }
        }

        public bool CheckIsValidOdbFile() {
            return true;
        }
        public bool CheckIsValidAdminLogin(string username, string password) {
            return true;
        }
        
        #region Constructors
        public OrgDbInstanceModel() : base() {

        }
        /// <summary>
        /// Builds the model from an existing IOrgDbInstance through the base constructor.
        /// </summary>
        public OrgDbInstanceModel(IOrgDbInstance instance) : base(instance) {

        }
        #endregion
    }
}
