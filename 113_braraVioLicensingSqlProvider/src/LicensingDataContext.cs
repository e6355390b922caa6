/*
 * Maps three licensing entities (licenses, license-user assignments and security references) onto
 * tables in the "org" schema with Entity Framework Core, and adds licensing queries and saves on
 * top of the shared data context. Saves go through SaveAsync, which checks for a current user,
 * asks CanSave whether the element is allowed, then hands each entity type to its own behavior
 * class. SetLicenseModelForUserAsync validates the model, loads the license and counts its
 * existing assignments through GetCountUsersForLicenseAsync before a new assignment is written.
 * GetLicensesForUserAsync expands any master license a user holds into its sub-licenses.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.EntityFrameworkCore;
using braraVio.Data.Contracts;
using braraVio.Data.SqlProvider;
using braraVio.Licensing.Contracts;
using braraVio.Licensing.Contracts.ComponentModel;
using braraVio.Licensing.Contracts.Diagnostics;
using braraVio.Licensing.Shared;
using braraVio.Licensing.SqlProvider.Behaviors;
using braraVio.Common.Diagnostics;
using LicenseModel = braraVio.Data.Contracts.ComponentModel.LicenseModel;
using InvalidLicenseReason = braraVio.Data.Contracts.ComponentModel.InvalidLicenseReason;

namespace braraVio.Licensing.SqlProvider
{
    public class LicensingDataContext : SharedDataContext
    {
        public DbSet<LicenseBase> Licenses { get; set; }

        public DbSet<LicenseUser> LicenseUsers { get; set; }

        public DbSet<SecurityReference> SecurityReferences { get; set; }

        /// <summary>
        /// Returns true for the three entity types this context maps and defers every other type to
        /// the base context, so SaveAsync's default branch is reached only for types the base
        /// accepts.
        /// </summary>
        public override bool CanSave<T>(T element)
        {
            switch (element)
            {
                case LicenseBase de:
                case LicenseUser ls:
                case SecurityReference sr:
                    return true;

                default:
                    return base.CanSave(element);
            }
        }

        /// <summary>
        /// Counts the assignments of one license under one model; Undefined is rejected, so only
        /// Permanent or Concurrent seats are counted.
        /// </summary>
        public int GetCountUsersForLicense(Guid licenseId, LicenseModel licenseModel)
        {
            if (licenseModel != LicenseModel.Permanent && licenseModel != LicenseModel.Concurrent)
                throw new ArgumentException("LicenseModel must be either 'Permanent' or 'Concurrent'",
                    nameof(licenseModel));

            // Find returns an already tracked entity without a query, otherwise it loads by key;
            // checking existence first makes an unknown id throw instead of returning a count of
            // zero.
            var licenseInstance = Licenses.Find(licenseId);
            if (licenseInstance == null)
                throw new InvalidLicenseException(InvalidLicenseReason.LicenseNotFound, "License not found");

            return LicenseUsers.Count(p => p.LicenseObjectId == licenseId && p.LicenseModel == licenseModel);
        }

        /// <summary>
        /// Asynchronous twin of GetCountUsersForLicense with the same validation and order of
        /// steps; SetLicenseModelForUserAsync relies on it for the seat check.
        /// </summary>
        public async Task<int> GetCountUsersForLicenseAsync(Guid licenseId, LicenseModel licenseModel)
        {
            if (licenseModel != LicenseModel.Permanent && licenseModel != LicenseModel.Concurrent)
                throw new ArgumentException("LicenseModel must be either 'Permanent' or 'Concurrent'",
                    nameof(licenseModel));

            var licenseInstance = await Licenses.FindAsync(licenseId);
            if (licenseInstance == null)
                throw new InvalidLicenseException(InvalidLicenseReason.LicenseNotFound, "License not found");

            return await LicenseUsers.CountAsync(p => p.LicenseObjectId == licenseId && p.LicenseModel == licenseModel);
        }

        public async Task<IEnumerable<ILicense>> GetLicensesForUserAsync(Guid userObjectId,
            LicenseModel licenseModel)
        {
            /*
             * Algorithm
             * Step 1: Load the license for the user
             * Step 2: Check if any of the licenses is a Master License
             * Step 3: If so, load all sub licenses based on the master license
             * Step 4: Add those sub licenses to the result set of license
             * Step 5: Return collection of licenses
             */

            var licenses = await LicenseUsers.AsNoTracking()
                .Include(i => i.LicenseInstance)
                .Where(p => p.UserObjectId == userObjectId && p.LicenseModel == licenseModel)
                .Select(s => s.LicenseInstance).ToListAsync();

            // Sub-licenses are collected in a separate list because adding to licenses while the
            // loop enumerates licenses.Where would throw an InvalidOperationException.
            var additional = new List<LicenseBase>();
            // IsMasterLicense is ignored in the model, so this filter runs in memory over the
            // loaded list; each master costs one extra database query.
            foreach (var masterLicense in licenses.Where(p => p.IsMasterLicense))
            {
                var subs = await Licenses.Where(p => p.MasterLicenseKey == masterLicense.ObjectId).ToListAsync();
                // Skips sub-licenses the user already holds directly. Example: the user holds
                // master M and sub S1, M owns S1 and S2, so only S2 is added.
                additional.AddRange(subs.Where(p => licenses.FirstOrDefault(f => f.ObjectId == p.ObjectId) == null));
            }

            if (additional.Any())
                licenses.AddRange(additional);

            // Distinct also covers a sub-license that two different masters in the list both own.
            return licenses.Distinct();
        }

        /// <summary>
        /// Registers a security context by passing the reference through Guard.ArgumentIsOfType as
        /// a SecurityReference and saving it with the same call SaveAsync uses for that type.
        /// </summary>
        public async Task RegisterSecurityContextAsync(IContextReference reference, bool throwOnDuplicate = true)
        {
            await SecurityReferenceBehavior.SaveAsync(Guard.ArgumentIsOfType<SecurityReference>(reference), this,
                false);
        }

        /// <summary>
        /// Single entry point for saving; the order matters because the user check runs before
        /// CanSave, so an anonymous caller gets UnauthorizedAccessException even for a type this
        /// context would refuse.
        /// </summary>
        public async Task SaveAsync<T>(T element)
        {
            if (CurrentUserObjectId == Guid.Empty)
            {
                throw new UnauthorizedAccessException(GetType().Name +
                                                      " requires a valid user to be logged in for this operation");
            }

            if (!CanSave(element))
            {
                throw new InvalidOperationException(typeof(T).Name + " can not be saved by the " + GetType().Name +
                                                    " context");
            }

            // Dispatches by runtime type so each entity is written by its own behavior class with
            // this context passed in; types CanSave allowed through the base fall to
            // base.SaveAsync.
            switch (element)
            {
                case LicenseBase license:
                    await LicenseBehaviors.SaveAsync(license, this);
                    break;

                case LicenseUser licenseUser:
                    await LicenseUserBehavior.SaveAsync(licenseUser, this);
                    break;

                case SecurityReference security:
                    await SecurityReferenceBehavior.SaveAsync(security, this, false);
                    break;

                default:
                    await base.SaveAsync(element);
                    break;
            }
        }

        /// <summary>
        /// Records that a user holds a license under a model, scoped to a security instance, after
        /// checking the model and the seat limit.
        /// </summary>
        public async Task SetLicenseModelForUserAsync(Guid userObjectId, Guid securityInstanceId, Guid licenseId,
            LicenseModel licenseModel)
        {
            // Undefined is accepted here in addition to the two counted models, unlike in the
            // counting methods.
            if (licenseModel != LicenseModel.Permanent && licenseModel != LicenseModel.Concurrent &&
                licenseModel != LicenseModel.Undefined)
                throw new ArgumentException(
                    "LicenseModel must be either 'Permanent' or 'Concurrent' or 'Locked'",
                    nameof(licenseModel));

            var licenseInstance = await Licenses.FindAsync(licenseId);
            if (licenseInstance == null)
                throw new InvalidLicenseException(InvalidLicenseReason.LicenseNotFound, "License not found");

            // Undefined skips the count; GetCountUsersForLicenseAsync would throw an
            // ArgumentException for it, and neither limit below applies to it.
            var countUsers = licenseModel == LicenseModel.Undefined
                ? 0
                : await GetCountUsersForLicenseAsync(licenseId, licenseModel);
            // A new seat is allowed only while the current count is below the limit. Example:
            // MaxUsers is 5 and 4 Permanent users exist, so 4 >= 5 is false and the fifth is
            // saved; with 5 existing, 5 >= 5 throws MaxLicenseExceededException.
            if (licenseModel == LicenseModel.Permanent && countUsers >= licenseInstance.MaxUsers ||
                licenseModel == LicenseModel.Concurrent && countUsers >= licenseInstance.MaxUsersConcurrent)
                throw new MaxLicenseExceededException(licenseId, licenseModel);

            // The count and this save are separate steps with no lock around them in this method.
            var licenseUser = new LicenseUser(licenseId, userObjectId, securityInstanceId, licenseModel);
            await LicenseUserBehavior.SaveAsync(licenseUser, this);
        }

        public LicensingDataContext(string connectionString) : base(connectionString)
        {
        }

        /// <summary>
        /// Passes a user id to the base context; SaveAsync refuses to run while CurrentUserObjectId
        /// is Guid.Empty.
        /// </summary>
        public LicensingDataContext(string connectionString, Guid userObjectId) : base(connectionString, userObjectId)
        {
        }

        /// <summary>
        /// Each entity is mapped with the same pattern: table and key, properties bound to private
        /// backing fields, audit columns renamed, and computed properties ignored.
        /// </summary>
        protected override void OnModelCreating(ModelBuilder modelBuilder)
        {
            // Runs first so the base context's mappings are in place before the licensing entities
            // are added.
            base.OnModelCreating(modelBuilder);

            #region LicenseBase

            modelBuilder.Entity<LicenseBase>()
                .ToTable("Licenses", "org");

            modelBuilder.Entity<LicenseBase>()
                .HasKey(pk => pk.ObjectId);

            // HasField makes Entity Framework read and write the named private field directly
            // instead of going through the property.
            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.ObjectId)
                .HasField("_objectId");

            // The value is expected from the database on insert and on update, and Entity
            // Framework reads it back after each save rather than sending it.
            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.UniqueId)
                .HasField("_uniqueId")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.CreatedByObjectId).HasColumnName("CreatedBy")
                .HasField("_createdByObjectId");

            // Generated on insert only, so the creation time is set once and not resent on later
            // updates.
            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .ValueGeneratedOnAdd();

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.ModifiedByObjectId).HasColumnName("ModifiedBy")
                .HasField("_modifiedByObjectId");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.ModifiedOn)
                .HasField("_modifiedOn");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.Checksum)
                .HasField("_checksum");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.Comment)
                .HasField("_comment");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.Expires)
                .HasField("_expires");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.IsLocked)
                .HasField("_isLocked");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.LastDownloadValue).HasColumnName("LastDownload")
                .HasField("_lastDownloadValue");

            // Stored as an int column holding the enum's numeric value.
            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.LicenseType)
                .HasField("_licenseType")
                .HasConversion<int>();

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.MasterLicenseKey)
                .HasField("_masterLicenseKey");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.MaxUsers)
                .HasField("_maxUsers");

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.MaxUsersConcurrent)
                .HasField("_maxUsersConcurrent");

            // The property name differs from the column name, and values are limited to 8
            // characters.
            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.SerialNumber).HasColumnName("SerialNo")
                .HasField("_serialNumber")
                .HasMaxLength(8);

            modelBuilder.Entity<LicenseBase>()
                .Property(p => p.ShortName)
                .HasField("_shortName")
                .HasMaxLength(20);

            // Optional link to a property group whose key equals the license's own ObjectId, so
            // the license key also acts as the foreign key.
            modelBuilder.Entity<LicenseBase>()
                .HasOne(o => o.PropertyGroupInstance)
                .WithMany()
                .HasPrincipalKey(pk => pk.ObjectId)
                .HasForeignKey(fk => fk.ObjectId)
                .IsRequired(false);

            // Computed or navigation-style members excluded from the table, so they produce no
            // columns and cannot be used in database-side queries.
            modelBuilder.Entity<LicenseBase>()
                .Ignore(i => i.Creator)
                .Ignore(i => i.IsEntryTracked)
                .Ignore(i => i.IsModified)
                .Ignore(i => i.Modifier)
                .Ignore(i => i.IsCurrentlyValid)
                .Ignore(i => i.IsMasterLicense)
                .Ignore(i => i.IsValidLicense)
                .Ignore(i => i.LastDownload)
                .Ignore(i => i.LicenseKey)
                .Ignore(i => i.LicenseName)
                .Ignore(i => i.ConcurrentUsers)
                .Ignore(i => i.PermanentUsers)
                .Ignore(i => i.PropertyGroup)
                .Ignore(i => i.SubLicenses)
                .Ignore(i => i.Properties)
                .Ignore(i => i.GroupName)
                .Ignore(i => i.UserInstances);

            #endregion

            #region LicenseUser

            // Assignment rows linking a user and security instance to a license under one license
            // model.
            modelBuilder.Entity<LicenseUser>()
                .ToTable("LicenseUsers", "org");

            modelBuilder.Entity<LicenseUser>()
                .HasKey(pk => pk.ObjectId);

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.ObjectId)
                .HasField("_objectId");

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.UniqueId)
                .HasField("_uniqueId")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.CreatedByObjectId).HasColumnName("CreatedBy")
                .HasField("_createdByObjectId");

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .ValueGeneratedOnAdd();

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.ModifiedByObjectId).HasColumnName("ModifiedBy")
                .HasField("_modifiedByObjectId");

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.ModifiedOn)
                .HasField("_modifiedOn");

            // Stored as a short column, unlike LicenseType which is stored as an int.
            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.LicenseModel)
                .HasField("_licenseModel")
                .HasConversion<short>();

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.LicenseObjectId)
                .HasField("_licenseObjectId");

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.SecurityInstanceId)
                .HasField("_securityInstanceId");

            modelBuilder.Entity<LicenseUser>()
                .Property(p => p.UserObjectId)
                .HasField("_userObjectId");

            // Links each assignment to its license through LicenseObjectId and fills the license's
            // UserInstances; GetLicensesForUserAsync relies on this navigation when it calls
            // Include.
            modelBuilder.Entity<LicenseUser>()
                .HasOne(o => o.LicenseInstance)
                .WithMany(m => m.UserInstances)
                .HasForeignKey(fk => fk.LicenseObjectId);

            // License and Name are left out of the mapping; the mapped navigation to the license
            // is LicenseInstance.
            modelBuilder.Entity<LicenseUser>()
                .Ignore(i => i.Creator)
                .Ignore(i => i.IsEntryTracked)
                .Ignore(i => i.IsModified)
                .Ignore(i => i.Modifier)
                .Ignore(i => i.License)
                .Ignore(i => i.Name);

            #endregion

            #region SecurityReference

            // Security references live in the SecurityContext table, which is not named after the
            // entity.
            modelBuilder.Entity<SecurityReference>()
                .ToTable("SecurityContext", "org");

            modelBuilder.Entity<SecurityReference>()
                .HasKey(pk => pk.ObjectId);

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.ObjectId)
                .HasField("_objectId");

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.UniqueId)
                .HasField("_uniqueId")
                .ValueGeneratedOnAddOrUpdate();

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.CreatedByObjectId).HasColumnName("CreatedBy")
                .HasField("_createdByObjectId");

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.CreatedOn)
                .HasField("_createdOn")
                .ValueGeneratedOnAdd();

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.ModifiedByObjectId).HasColumnName("ModifiedBy")
                .HasField("_modifiedByObjectId");

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.ModifiedOn)
                .HasField("_modifiedOn");

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.ConnectionString)
                .HasField("_connectionString");

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.ModuleName)
                .HasField("_moduleName");

            modelBuilder.Entity<SecurityReference>()
                .Property(p => p.Title)
                .HasField("_title");

            // Only the shared audit helpers are ignored here; the connection string, module name
            // and title are all stored as columns.
            modelBuilder.Entity<SecurityReference>()
                .Ignore(i => i.Creator)
                .Ignore(i => i.IsEntryTracked)
                .Ignore(i => i.IsModified)
                .Ignore(i => i.Modifier);

            #endregion
        }
    }
}
