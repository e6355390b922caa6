/*
 * Holds the state of one licensing session: the ids of related instances, a configuration path, a
 * license model, a process id, an optional Spid, and the subscribers attached to it. Each settable
 * Session value is written through SetPropertyValue rather than assigned directly, so every change
 * takes that one path. SessionSubscriber points back to its owning Session. Session exposes the
 * same subscribers both as a concrete collection and as the ISessionSubscriber sequence the
 * interface requires. LoginTime is not stored on its own; it reads the creation time kept by the
 * base class.
 */
using log4net;
using braraVio.Common;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Shared;
using braraVio.Licensing.Contracts;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Security;

namespace braraVio.Licensing.Shared
{
    public class Session : BaseWithCreationInfo, ISession
    {
        #region Private Fields

        private static readonly ILog _logger = LoggerExtensions.Logger(typeof(Session));

        private string _configurationFilepath;
        private System.Guid _licenseId;
        private LicenseModel _licenseModel;
        private System.Guid _metadataInstanceId;
        private int _processId;
        private System.Guid _securityInstanceId;
        private System.Guid _licensingInstanceId;
        private System.Nullable<int> _spid;
        /// <summary>
        /// The constructor fills this with a HashSet, so adding the same SessionSubscriber instance
        /// twice keeps one entry. SessionSubscriber does not override equality, so two distinct
        /// instances with equal ids are both kept.
        /// </summary>
        private ICollection<SessionSubscriber> _subscriberInstances;

        #endregion Private Fields

        #region Public Constructors

        public Session()
        {
            _subscriberInstances = new System.Collections.Generic.HashSet<SessionSubscriber>();
        }

        #endregion Public Constructors

        #region Public Properties

        public string ConfigurationFilepath
        {
            get { return _configurationFilepath; }
            set
            {
                this.SetPropertyValue(ref _configurationFilepath, value, nameof(ConfigurationFilepath));
            }
        }

        /// <summary>
        /// Enumerates SubscriberInstances on each call, so the result follows the current
        /// collection; for example, three stored subscribers give 3.
        /// </summary>
        public int Count => this.SubscriberInstances.Count();

        public System.Guid LicenseId
        {
            get { return _licenseId; }
            set
            {
                this.SetPropertyValue(ref _licenseId, value, nameof(LicenseId));
            }
        }

        public System.Guid LicensingInstanceId
        {
            get { return _licensingInstanceId; }
            set
            {
                this.SetPropertyValue(ref _licensingInstanceId, value, nameof(LicensingInstanceId));
            }
        }

        public LicenseModel LicenseModel
        {
            get { return _licenseModel; }
            set
            {
                this.SetPropertyValue(ref _licenseModel, value, nameof(LicenseModel));
            }
        }

        /// <summary>
        /// Returns CreatedOn from the base, so login time and creation time cannot differ for a
        /// session.
        /// </summary>
        public System.DateTime LoginTime => this.CreatedOn;

        public System.Guid MetadataInstanceId
        {
            get { return _metadataInstanceId; }
            set
            {
                this.SetPropertyValue(ref _metadataInstanceId, value, nameof(MetadataInstanceId));
            }
        }

        public override string Name { get; set; }

        public int ProcessId
        {
            get { return _processId; }
            set
            {
                this.SetPropertyValue(ref _processId, value, nameof(ProcessId));
            }
        }

        public System.Guid SecurityInstanceId
        {
            get { return _securityInstanceId; }
            set
            {
                this.SetPropertyValue(ref _securityInstanceId, value, nameof(SecurityInstanceId));
            }
        }

        public System.Nullable<int> Spid
        {
            get { return _spid; }
            set
            {
                this.SetPropertyValue(ref _spid, value, nameof(Spid));
            }
        }

        public System.Collections.Generic.IEnumerable<ISessionSubscriber> Subscribers => this.SubscriberInstances;
        /// <summary>
        /// If the field is null, a new ObservableCollection is created and stored, so callers never
        /// get null. That collection is not the HashSet made by the constructor, so it does not
        /// drop repeated instances.
        /// </summary>
        public virtual ICollection<SessionSubscriber> SubscriberInstances => _subscriberInstances ?? (_subscriberInstances = new ObservableCollection<SessionSubscriber>());

        #endregion Public Properties

        #region Public Methods

        [SecurityCriticalAttribute]
        public void AddSubscriber(int appDomainId)
        {
        }

        [SecurityCriticalAttribute]
        public void RemoveSubscriber(int appDomainId)
        {
        }

        #endregion Public Methods
    }

    public class SessionSubscriber : ISessionSubscriber
    {
        #region Public Constructors

        public SessionSubscriber() : base()
        {
        }

        #endregion Public Constructors

        #region Public Properties

        public int AppDomainId { get; set; }
        public System.DateTime LoginTime { get; set; }
        public System.Guid ObjectId { get; set; }
        public ISession Session 
		{ 
			get 
			{ 
				return this.SessionInstance;
			} 
			set 
			{ 
				// The cast requires the concrete Session type. Any other ISession implementation
				// throws InvalidCastException, while null is stored as null.
				this.SessionInstance = (Session)value;
			} 
		}
        /// <summary>
        /// Backing value for Session. Setting it directly bypasses the cast above.
        /// </summary>
        public virtual Session SessionInstance { get; set; }
        public System.Guid SessionObjectId { get; set; }
        public long UniqueId { get; set; }

        #endregion Public Properties
    }
}
