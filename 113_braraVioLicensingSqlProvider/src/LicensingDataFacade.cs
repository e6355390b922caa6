using Autofac;
using log4net;
using Microsoft.EntityFrameworkCore;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Shared;
using braraVio.Licensing.SqlProvider.Behaviors;
using braraVio.Security.Contracts;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace braraVio.Licensing.SqlProvider
{
    /// <summary>
    /// Represents the default LicensingDataFacade implementation
    /// </summary>
    public class LicensingDataFacade : ILicensingDataFacade, IDisposable, IAsyncDisposable
    {
        public string ConnectionString { get; set; }

        /// <summary>
        /// For write operations to track modifications.
        /// </summary>
        public Guid? UserObjectId { get; set; }

        private static readonly ILog _logger = typeof(LicensingDataFacade).Logger();

        #region Constructors

        /// <summary>
        /// Creates a new read-only version
        /// </summary>
        /// <param name="connectionString">The connection string to access.</param>
        public LicensingDataFacade(string connectionString)
        {
            ConnectionString = connectionString;
        }

        /// <summary>
        /// Creates a new version supporting user object id.
        /// </summary>
        /// <param name="connectionString">The connection string to access.</param>
        /// <param name="userObjectId"></param>
        public LicensingDataFacade(string connectionString, Guid userObjectId) : this(connectionString)
        {
            UserObjectId = userObjectId;
        }

        #endregion

        #region Private helpers

        /// <summary>
        /// Creates a context for write access
        /// </summary>
        /// <returns></returns>
        private LicensingDataContext CreateContext()
        {
            // Passing UserObjectId as a Guid parameter is what distinguishes a writable context
            // from the read-only one; when UserObjectId is null the parameter carries no value, so
            // Autofac's match on Guid depends on how that null is boxed.
            return Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
        }

        /// <summary>
        /// Creates a context for readonly access
        /// </summary>
        /// <returns></returns>
        private LicensingDataContext CreateReadonlyContext()
        {
            // Resolving with only the connection string selects the read-only constructor of
            // LicensingDataContext, so no user is recorded for modifications.
            return Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
        }

        #endregion

        #region Disposable support

        private bool _isDisposed;
        private ILifetimeScope _scope;

        /// <summary>
        /// Returns the current scope and if needed creates the initial lifetime scope for this class
        /// </summary>
        private ILifetimeScope Scope => _scope ?? (_scope = ComponentFactory.CurrentScope
                                                                            .BeginLifetimeScope());

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Follows the standard dispose pattern: disposing is true only from Dispose(), and the
        /// flag makes repeated calls a no-op. With disposing false nothing is released here,
        /// because DisposeAsync has already released the scope.
        /// </summary>
        private void Dispose(bool disposing)
        {
            if (_isDisposed)
                return;

            if (disposing)
            {
                _scope?.Dispose();

                _scope = null;
            }

            _isDisposed = true;
        }

        public async ValueTask DisposeAsync()
        {
            // The scope is released asynchronously first; Dispose(false) afterwards only marks the
            // instance as disposed, so the scope is never disposed twice.
            await DisposeAsyncCore();

            Dispose(false);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Can be called on its own; it clears _scope but does not set _isDisposed, so a later
        /// Dispose still runs and finds nothing to release.
        /// </summary>
        public async ValueTask DisposeAsyncCore()
        {
            if (_scope is not null)
            {
                await _scope.DisposeAsync();

                _scope = null;
            }
        }

        #endregion

        #region Content HasFeature

        /// <summary>
        /// Checks for a specific feature and returns <value >true</value> if found, <value>false</value> otherwise.
        /// </summary>
        /// <param name="feature">The feature being checked. This can be a string representing a license's shortName or a Guid representing the LicenseKey.</param>
        /// <returns>
        /// <value>true</value> if the feature is included with the currently active license.
        /// </returns>
        public bool HasFeature(object feature)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            // A Guid is matched against LicenseKey and a string against ShortName; any other type,
            // including null, yields false without a query. This only tests that such a license
            // row exists, not its lock state or expiry.
            if (feature is Guid guid)
                return context.Licenses.Any(p => p.LicenseKey == guid);

            if (feature is string shortName)
                return context.Licenses.Any(p => p.ShortName == shortName);

            return false;
        }

        /// <summary>
        /// Checks for a specific feature and returns <value >true</value> if found, <value>false</value> otherwise.
        /// </summary>
        /// <param name="feature">The feature being checked. This can be a string representing a license's shortName or a Guid representing the LicenseKey.</param>
        /// <returns>
        /// <value>true</value> if the feature is included with the currently active license.
        /// </returns>
        public async Task<bool> HasFeatureAsync(object feature)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            if (feature is Guid guid)
                return await context.Licenses.AnyAsync(p => p.LicenseKey == guid);

            if (feature is string shortName)
                return await context.Licenses.AnyAsync(p => p.ShortName == shortName);

            return false;
        }

        #endregion

        #region Users and Licenses

        /// <summary>
        /// returns all determined licenses assigned to the validated user or the whole, if no user provided
        /// </summary>
        /// <param name="userObjectId">The optional userObjectId of the current (finalized) user.</param>
        /// <param name="fullGraph">(Optional)</param>
        /// <returns>
        /// The complete list of existing licenses.
        /// </returns>
        public IEnumerable<ILicense> GetAllLicenses(Guid? userObjectId = null, bool fullGraph = true)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            // Both null and Guid.Empty mean "no user", so every license is returned; fullGraph is
            // not used by either branch.
            if (userObjectId == null || userObjectId.Value == Guid.Empty)
            {
                return context.Licenses.AsNoTracking().ToList();
            }

            // Licenses are reached through the LicenseUsers rows of the user, and Distinct
            // collapses a license the user holds under several models into one entry.
            return context.LicenseUsers
                .AsNoTracking()
                .Where(p => p.UserObjectId == userObjectId.Value)
                .Select(s => s.License)
                .Distinct()
                .ToList();
        }

        /// <summary>
        /// returns all determined licenses assigned to the validated user or the whole, if no user provided
        /// </summary>
        /// <param name="userObjectId">The optional userObjectId of the current (finalized) user.</param>
        /// <param name="fullGraph">(Optional)</param>
        /// <returns>
        /// The complete list of existing licenses.
        /// </returns>
        public async Task<IEnumerable<ILicense>> GetAllLicensesAsync(Guid? userObjectId = null, bool fullGraph = true)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            if (userObjectId == null || userObjectId.Value == Guid.Empty)
            {
                return await context.Licenses.AsNoTracking().ToListAsync();
            }

            return await context.LicenseUsers
                .AsNoTracking()
                .Where(p => p.UserObjectId == userObjectId.Value)
                .Select(s => s.License)
                .Distinct()
                .ToListAsync();
        }

        /// <summary>
        /// Assigns the given license info to the user.
        /// </summary>
        /// <param name="licenseObjectId">The license's unique entity ID.</param>
        /// <param name="licenseModel">Can be validated as Namded, Concurrent or Both.</param>
        /// <param name="userObjectId">The user's unique entity ID.</param>
        /// <param name="securityContext"></param>
        /// <returns>
        /// The state for the assignment of the user license.
        /// </returns>
        public async Task<InvalidLicenseReason> AssignLicenseAsync(Guid licenseObjectId, Guid userObjectId,
            IContextReference securityContext, LicenseModel licenseModel)
        {
            // Validate the Security context implementation and instance id
            if (securityContext is not ISharedSecurityContext securityInstance ||
                securityInstance.InstanceId != securityContext.InstanceId)
            {
                // It should not happen, if so let's abandon the operation
                throw new InvalidOperationException("Invalid security context");
            }

            // The writing user is the current user of the security context, not UserObjectId of
            // this facade; if CurrentUser is null the Guid parameter is null.
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), securityInstance.CurrentUser?.ObjectId));
            // Validate the license for limits.
            LicenseBase license = await context.Licenses.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == licenseObjectId);
            if (license == null)
                return InvalidLicenseReason.LicenseNotFound;
            if (license.IsLocked)
                return InvalidLicenseReason.LicensedLocked;

            // The limit is counted per model: named and concurrent assignments of the same license
            // are counted separately. The count and the save are separate steps with no lock, so
            // concurrent calls can each see room below the limit. For example, with MaxUsers 5 and
            // 5 named rows, a sixth named assignment returns LicensedUserExceeded.
            int currentLicenses = await context.LicenseUsers.AsNoTracking().Where(p => p.LicenseObjectId == licenseObjectId && p.LicenseModel == licenseModel).CountAsync();
            // Only Named and Concurrent have a limit check; any other model, such as a combined
            // value, is saved without checking either limit. Expiry and checksum are not checked
            // here; CheckLicenseAsync does that.
            if (licenseModel == LicenseModel.Named && currentLicenses >= license.MaxUsers)
                return InvalidLicenseReason.LicensedUserExceeded;

            if (licenseModel == LicenseModel.Concurrent && currentLicenses >= license.MaxUsersConcurrent)
                return InvalidLicenseReason.LicensedUserConcurrentExceeded;

            // The positional parameters must stay in the order license id, user id, model to match
            // the ILicenseUser constructor that is resolved.
            ILicenseUser licenseUser = Scope.Resolve<ILicenseUser>(new PositionalParameter(0, licenseObjectId),
                                                                   new PositionalParameter(1, userObjectId),
                                                                   new PositionalParameter(2, licenseModel));
            // We need to set this here for further operations and comparisons
            // => Since we currently can't derive a relationship between the EDM and the security context.
            licenseUser.SecurityInstanceId = securityInstance.InstanceId;
            await context.SaveAsync(licenseUser);

            return InvalidLicenseReason.Valid;
        }

        /// <summary>
        /// Checks the given license for existence, lock state, expiration, checksum and available users.
        /// </summary>
        /// <param name="licenseObjectId">The license's unique entity ID.</param>
        /// <param name="licenseModel">The license model to check the user limit for.</param>
        /// <returns>
        /// The state of the license.
        /// </returns>
        public async Task<InvalidLicenseReason> CheckLicenseAsync(Guid licenseObjectId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            LicenseBase license = await context.Licenses.AsNoTracking().FirstOrDefaultAsync(p => p.ObjectId == licenseObjectId);
            if (license == null)
                return InvalidLicenseReason.LicenseNotFound;
            if (license.IsLocked)
                return InvalidLicenseReason.LicensedLocked;
            // A license whose Expires equals the current UTC time already counts as expired;
            // Expires is compared with UtcNow, so it is expected to be stored in UTC.
            if (license.Expires <= DateTime.UtcNow)
                return InvalidLicenseReason.LicenseExpired;
            // The stored checksum must equal a fresh encoding of the same record; any change to
            // the encoded fields outside ValidateLicenseAsync makes the license invalid until it
            // is re-stamped.
            if (license.Checksum != LicenseBase.Encode(license))
                return InvalidLicenseReason.InvalidChecksum;

            // This only rejects a license with no capacity for the model at all; it does not
            // compare with the number of users already assigned.
            if (licenseModel == LicenseModel.Named && license.MaxUsers <= 0)
                return InvalidLicenseReason.LicensedUserExceeded;

            if (licenseModel == LicenseModel.Concurrent && license.MaxUsersConcurrent <= 0)
                return InvalidLicenseReason.LicensedUserConcurrentExceeded;

            return InvalidLicenseReason.Valid;
        }

        /// <summary>
        /// Gets the license model for the given license object id.
        /// </summary>
        /// <returns>The license model for the user and license.</returns>
        public LicenseModel GetLicenseModel(Guid userObjectId, Guid licenseId)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            // If the user has several rows for the same license, FirstOrDefault picks one without
            // ordering; no row gives LicenseModel.None.
            LicenseUser assignedUser = context.LicenseUsers.FirstOrDefault(p => p.UserObjectId == userObjectId && p.LicenseObjectId == licenseId);
            return assignedUser?.LicenseModel ?? LicenseModel.None;
        }

        /// <summary>
        /// Sets the license model for the given user and license.
        /// </summary>
        public async Task SetLicenseModelForUserAsync(Guid userObjectId, Guid securityInstanceId, Guid licenseId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = CreateContext();
            await context.SetLicenseModelForUserAsync(userObjectId, securityInstanceId, licenseId, licenseModel);
        }

        /// <summary>
        /// Returns true if the user has a license of the given type.
        /// </summary>
        public bool ValidateUserHasAnyLicense(Guid userObjectId, LicenseModel licenseModel)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            // Treats licenseModel as flags: a row matches when all its bits are contained in the
            // requested value. For example, asking for Named | Concurrent accepts rows of either
            // model, while asking for Named does not accept a row stored as Named | Concurrent.
            // Rows with None never match, since an empty flag set would be contained in any
            // request.
            return context.LicenseUsers.Any(p => p.UserObjectId == userObjectId && p.LicenseModel != LicenseModel.None && (licenseModel & p.LicenseModel) == p.LicenseModel);
        }

        /// <summary>
        /// Returns true if the user has a license of the given type.
        /// </summary>
        public async Task<bool> ValidateUserHasAnyLicenseAsync(Guid userObjectId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.LicenseUsers.AnyAsync(p => p.UserObjectId == userObjectId && p.LicenseModel != LicenseModel.None && (licenseModel & p.LicenseModel) == p.LicenseModel);
        }

        /// <summary>
        /// Returns true if the user has a license of the given type for the exact license instance.
        /// </summary>
        public bool ValidateUserHasLicense(Guid userObjectId, Guid licenseObjectId, LicenseModel licenseModel)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return context.LicenseUsers.Any(p => p.UserObjectId == userObjectId &&
                                                 p.LicenseObjectId == licenseObjectId &&
                                                 p.LicenseModel != LicenseModel.None &&
                                                 (licenseModel & p.LicenseModel) == p.LicenseModel);
        }

        /// <summary>
        /// Returns true if the user has a license of the given type for the exact license instance.
        /// </summary>
        public async Task<bool> ValidateUserHasLicenseAsync(Guid userObjectId, Guid licenseObjectId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.LicenseUsers.AnyAsync(p => p.UserObjectId == userObjectId &&
                                                            p.LicenseObjectId == licenseObjectId &&
                                                            p.LicenseModel != LicenseModel.None &&
                                                            (licenseModel & p.LicenseModel) == p.LicenseModel);
        }

        /// <summary>
        /// Gets a list of users for the given license id including the user model. This is for management only.
        /// </summary>
        public IEnumerable<ILicenseUser> GetLicenseUsers(Guid licenseObjectId, LicenseModel licenseModel)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return context.LicenseUsers.AsNoTracking().Where(p => p.LicenseObjectId == licenseObjectId && p.LicenseModel == licenseModel).ToList();
        }

        /// <summary>
        /// Gets a list of users for the given license id including the user model. This is for management only.
        /// </summary>
        public async Task<IEnumerable<ILicenseUser>> GetLicenseUsersAsync(Guid licenseObjectId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.LicenseUsers.AsNoTracking().Where(p => p.LicenseObjectId == licenseObjectId && p.LicenseModel == licenseModel).Distinct().ToListAsync();
        }


        /// <summary>
        /// Gets a list of all users for the given license id.
        /// </summary>
        public IEnumerable<Guid> GetUsersForLicense(Guid licenseObjectId, LicenseModel licenseModel)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return context.LicenseUsers.AsNoTracking().Where(p => p.LicenseObjectId == licenseObjectId && p.LicenseModel == licenseModel).Select(s => s.UserObjectId).ToList();
        }

        /// <summary>
        /// Gets a list of all users for the given license id.
        /// </summary>
        public async Task<IEnumerable<Guid>> GetUsersForLicenseAsync(Guid licenseObjectId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.LicenseUsers.AsNoTracking().Where(p => p.LicenseObjectId == licenseObjectId && p.LicenseModel == licenseModel).Select(s => s.UserObjectId).ToListAsync();
        }

        /// <summary>
        /// Gets a list of all users for the given license id.
        /// </summary>
        public int GetCountUsersForLicense(Guid licenseId, LicenseModel licenseModel)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return context.GetCountUsersForLicense(licenseId, licenseModel);
        }

        /// <summary>
        /// Gets a list of all users for the given license id.
        /// </summary>
        public async Task<int> GetCountUsersForLicenseAsync(Guid licenseId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.GetCountUsersForLicenseAsync(licenseId, licenseModel);
        }

        /// <summary>
        /// Retrieves a list of licenses for a concurrent or named users
        /// </summary>
        /// <param name="userObjectId"></param>
        /// <param name="licenseModel"></param>
        /// <returns></returns>
        public async Task<IEnumerable<ILicense>> GetLicensesForUserAsync(Guid userObjectId, LicenseModel licenseModel)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            // The join keeps one license per matching LicenseUsers row, so duplicates appear if
            // the user has several rows of the same model for one license; the property group is
            // loaded with each license.
            return await context.Licenses
                                .Join(context.LicenseUsers.Where(p => p.UserObjectId == userObjectId && p.LicenseModel == licenseModel),
                                      outer => outer.ObjectId,
                                      inner => inner.LicenseObjectId,
                                      (outer, inner) => outer)
                                .Include(i => i.PropertyGroupInstance)
                                .ToListAsync();
        }
        #endregion

        #region Licensing Properties

        /// <summary>
        /// Gets the requested property group or null, if not found.
        /// </summary>
        /// <param name="goupObjectId"></param>
        /// <returns>null or the property item.</returns>
        public IPropertyGroup GetPropertyGroup(Guid goupObjectId)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return context.GetPropertyGroup(goupObjectId, true);
        }

        /// <summary>
        /// Gets the requested property group or null, if not found.
        /// </summary>
        /// <param name="goupObjectId"></param>
        /// <returns>null or the property item.</returns>
        public async Task<IPropertyGroup> GetPropertyGroupAsync(Guid goupObjectId)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.GetPropertyGroupAsync(goupObjectId, true);
        }

        /// <summary>
        /// Retrieves a property value by name:
        /// </summary>
        /// <param name="name">The identifier name of the configuration property</param>
        /// <returns>The value assigned to the property or null, if not found.</returns>
        public IDataProperty GetPropertyByName(string name)
        {
            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return context.Properties.AsNoTracking().FirstOrDefault(p => p.Name == name);
        }

        /// <summary>
        /// Retrieves a property value by name:
        /// </summary>
        /// <param name="name">The identifier name of the configuration property</param>
        /// <returns>The value assigned to the property or null, if not found.</returns>
        public async Task<IDataProperty> GetPropertyByNameAsync(string name)
        {
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            return await context.Properties.AsNoTracking().FirstOrDefaultAsync(p => p.Name == name);
        }

        #endregion

        /// <summary>
        /// Validates the given license using all stored information and invokes a proper message, if invalid.
        /// Please note, each entity will be updated with the current validation date => writable context.
        /// </summary>
        /// <returns>True, if the license is valid.</returns>
        public async Task<bool> ValidateLicenseAsync(ILicense license)
        {
            try
            {
                // The download time is stamped before the checksum is computed, so the checksum is
                // computed over the new timestamp; reversing these steps would make the next
                // CheckLicenseAsync report InvalidChecksum.
                ((IServerLicense)license).LastDownload = DateTime.UtcNow;

                ((IServerLicense)license).Checksum = LicenseBehaviors.Encode(license);

                // A writable context is needed because the license is saved; it records
                // UserObjectId of this facade as the modifying user.
                await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));

                await context.SaveAsync(license);

                return true;
            }
            catch (Exception ex)
            {
                // Every failure, including a license that does not implement IServerLicense, is
                // logged and reported as false instead of thrown.
                _logger.Error(ex);
                return false;
            }
        }

        #region Security Context Support

        /// <summary>
        /// Registers a given context reference to the data layer. 
        /// </summary>
        /// <param name="reference">The underlying security reference.</param>
        /// <param name="throwOnDuplicate">Throws an exception if the id is already assigned.</param>
        /// <exception cref="ArgumentException">this exception is raised, if the instance id for the provided reference has already been assigned</exception>
        public async Task RegisterSecurityContextAsync(IContextReference reference, bool throwOnDuplicate = true)
        {
            // Registration uses a read-only context, so no modifying user is recorded; duplicate
            // handling is decided by throwOnDuplicate inside the context.
            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString));
            await context.RegisterSecurityContextAsync(reference, throwOnDuplicate);
        }

        #endregion

        #region Persistence

        /// <summary>
        /// Saves the a single validation field
        /// </summary>
        public void Save<T>(T element)
        {
            // Only Guid.Empty is rejected here; a null UserObjectId, as left by the one-argument
            // constructor, is not equal to Guid.Empty and passes this check.
            if (UserObjectId == Guid.Empty)
                throw new UnauthorizedAccessException("The licensing context requires a valid user to save any content");

            using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
            // Blocks on the asynchronous save; the context is disposed only after the save has
            // finished, and a failure surfaces wrapped in an AggregateException.
            context.SaveAsync(element).Wait();
        }

        /// <summary>
        /// Saves a single validation field.
        /// </summary>
        public async Task SaveAsync<T>(T element)
        {
            if (UserObjectId == Guid.Empty)
                throw new UnauthorizedAccessException("The licensing context requires a valid user to save any content");

            await using LicensingDataContext context = Scope.Resolve<LicensingDataContext>(new TypedParameter(typeof(string), ConnectionString), new TypedParameter(typeof(Guid), UserObjectId));
            await context.SaveAsync(element);
        }

        #endregion
    }
}
