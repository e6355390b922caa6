/*
 * A persisted entity holds a blob as either raw bytes or UTF-16 text, with character-addressed
 * string reads and writes, byte-addressed reads and writes, and a row lock in the database. Write
 * and WriteBytes change the in-memory content first, then SaveLocked takes the row lock through
 * Lock(context), saves in a transaction and releases the lock. The lock is the LockedBy column,
 * set by a conditional UPDATE that succeeds only while it is NULL, so a concurrent writer fails
 * with InvalidOperationException. Length counts characters for string content and bytes for binary
 * content, and the read methods check bounds against it. Read and write permissions are stored as
 * object ids and resolved against the current security context when read.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations.Schema;
using System.Data.Entity;
using System.IO;
using System.Linq;
using System.Security.AccessControl;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Autofac;
using log4net;
using braraVio.Data.Common.Entity;
using braraVio.Data.Contracts;
using braraVio.Common.Cache;
using braraVio.Common.ComponentModel;
using braraVio.Common.Contracts;
using braraVio.Common.Data;
using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Contracts.Diagnostics;
using braraVio.Metadata.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Common.Diagnostics;
using braraVio.Data.Messages;
using braraVio.Security.Contracts;
using Resources=braraVio.Data.Messages.Resources;

namespace braraVio.Metadata.Entity
{
    [Table("BinaryObjects")]
    public sealed class BinaryObject : TitledEntity, IBinaryObject
    {
        private readonly object _syncObject = new object(); 
        private static readonly ILog _logger = LoggerExtensions.Logger(typeof (BinaryObject));
        private byte[] _binaryContent;
        /// <summary>
        /// Backing int for IsLocked (0 or 1), held as an int so Interlocked can operate on it; it
        /// records only whether this instance took the row lock.
        /// </summary>
        private int _isLockedInternal;
        /// <summary>
        /// Counts characters when IsString is true and bytes otherwise, so byte bounds for string
        /// content are Length * 2.
        /// </summary>
        private int _length;
        private Guid? _lockedBy;
        private Guid? _writePermissionObjectId;
        private Guid? _readPermissionsObjectId;
        private short? _scopeOfVisibilityValue;

        [NotMapped]
        public object Content
        {
            // Returns the decoded string for text content, otherwise a new array of exactly Length
            // bytes, so callers never get the stored array itself.
            get
            {
                if (IsString)
                    return BinaryContent == null ? null : Encoding.Unicode.GetString(BinaryContent);
                if (BinaryContent == null) return null;
              
                var o = new byte[Length];
                using (var ms = new MemoryStream(o))
                    ms.Write(BinaryContent, 0, Length);
                
                return o;
            }
        }

        [Column("BinaryContent")]
        internal byte[] BinaryContent
        {
            get { return _binaryContent; }
            // Raises the change notification on every assignment, even when the same array is set
            // again.
            set
            {
                _binaryContent = value;
                OnPropertyChanged("BinaryContent");
            }
        }

        [NotMapped]
        public string DisplayName { get; internal set; }

        [Column("IsString")]
        public bool IsString { get; internal set; }

        public int Length
        {
            get { return _length; }
            set { SetPropertyValue(ref _length, value, "Length"); }
        }

        [Column("LockedBy")]
        public Guid? LockedBy
        {
            get { return _lockedBy; }
            set { SetPropertyValue(ref _lockedBy, value, "LockedBy"); }
        }

        protected override ILog Logger
        {
            get { return _logger; }
        }

        protected override ILifetimeScope Scope
        {
            get { return MetadataInstance.Scope; }
        }

        [NotMapped]
        public ApplicationScope ScopeOfVisibility
        {
            // A null stored value reads as Global; the setter stores the enum as a short in the
            // ApplicationScope column.
            get
            {
                return ScopeOfVisibilityValue == null ? ApplicationScope.Global : (ApplicationScope) ScopeOfVisibilityValue;
            }
            set { ScopeOfVisibilityValue = (short?)value; }
        }

        [Column("ApplicationScope")]
        internal short? ScopeOfVisibilityValue
        {
            get { return _scopeOfVisibilityValue; }
            // The notification uses the public name "ScopeOfVisibility", not this property's name,
            // so listeners bound to the public property see the change.
            set { SetPropertyValue(ref _scopeOfVisibilityValue, value, "ScopeOfVisibility"); }
        }

        public IPermission ReadPermission
        {
            // No stored id gives null; an id that the current security context's Permissions list
            // lacks throws UnauthorizedAccessException, so the permission is only visible to a
            // caller holding it.
            get
            {
                if (!ReadPermissionsObjectId.HasValue)
                    return null;
                var permission = ComponentFactory.GetService<ISecurityContext>().Permissions
                                                 .FirstOrDefault(p => p.ObjectId == ReadPermissionsObjectId.Value);
                if (permission == null)
                    throw new UnauthorizedAccessException(Resources.Error_PermissionNotFound);
                return permission;
            }
            // Only the permission's ObjectId is kept; assigning null clears it.
            set { ReadPermissionsObjectId = value == null ? (Guid?) null : value.ObjectId; }
        }

        [Column("ReadPermissionsObjectId")]
        internal Guid? ReadPermissionsObjectId
        {
            get { return _readPermissionsObjectId; }
            set
            {
                // Unchanged values raise no notification; a change is announced under the public
                // name ReadPermission.
                if (_readPermissionsObjectId == value) return;
                _readPermissionsObjectId = value;
                OnPropertyChanged("ReadPermission");
            }
        }

        public IPermission WritePermission
        {
            get
            {
                if (!WritePermissionObjectId.HasValue) return null;
                var permission = ComponentFactory.GetService<ISecurityContext>().Permissions
                                                 .FirstOrDefault(p => p.ObjectId == WritePermissionObjectId.Value);
                if (permission == null)
                    throw new UnauthorizedAccessException(Resources.Error_PermissionNotFound);
                return permission;
            }
            set { WritePermissionObjectId = value == null ? (Guid?)null : value.ObjectId;}
        }

        [Column("WritePermissionObjectId")]
        internal Guid? WritePermissionObjectId
        {
            get { return _writePermissionObjectId; }
            // Same pattern as ReadPermissionsObjectId: no notification when unchanged, otherwise
            // one for WritePermission.
            set
            {
                if (_writePermissionObjectId == value) return;
                _writePermissionObjectId = value;
                OnPropertyChanged("WritePermission");
            }
        }

        protected override TContext CreateDataContext<TContext>()
        {
            // The context comes from the Autofac scope, with the metadata instance's connection
            // string passed as its string constructor argument.
            return Scope.Resolve<TContext>(new TypedParameter(typeof (string),
                                                              ((IContextReference) MetadataInstance).ConnectionString));
        }

        public void Lock()
        {
            _logger.Debug(string.Format("Locking BinaryObject '{0}'", ObjectId));
            // Returns at once when this instance already holds the lock; otherwise a fresh context
            // is opened just for the lock UPDATE, and failures are logged and rethrown.
            if (IsLocked) return;

            try
            {
                using (DataContext context = CreateSafeDataContext<DataContext>())
                    Lock(context);
            }
            catch (Exception e)
            {
                _logger.Error(e, string.Format("FAILED locking BinaryObject {0}", ObjectId));
                throw;
            }
        }

        public string Read(int offset, int length)
        {
            // Offset and length are in characters; since UTF-16 stores each character in two
            // bytes, both are doubled to address BinaryContent.
            _logger.Debug(string.Format("Attempting to read a string of {0} length from offset {1}", length, offset));
            if (!IsString)
                throw new InvalidCastException();
            Guard.ArgumentIsInRange(length, 0, string.Format(Resources.Error_ParameterIsLessThanZeroWValue, "length", length));
            Guard.ArgumentIsInRange(offset, 0, string.Format(Resources.Error_ParameterIsLessThanZeroWValue, "offset", offset));

            // Example: Length 10, offset 3, length 4 copies bytes 6 to 13 into an 8-byte buffer;
            // offset 8 with length 4 gives 12 > 10 and throws.
            if (offset > Length)
                throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterIsInvalidEob, "offset", offset ));
            if (offset + length > Length)
                throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterIsInvalidEob, "offset + length", offset + length));

            var buffer = new byte[length * 2];
            using (var ms = new MemoryStream(buffer))
                 ms.Write(BinaryContent, offset * 2, length * 2);

            return Encoding.Unicode.GetString(buffer);
        }

        public byte[] ReadBytes(int offset, int length)
        {
            // Offset and length are in bytes whatever the content type.
            _logger.Debug(string.Format("Attempting to read {0} bytes from offset {1}", length, offset));

            Guard.ArgumentIsInRange(length, 0, string.Format(Resources.Error_ParameterIsLessThanZeroWValue, "length", length));
            Guard.ArgumentIsInRange(offset, 0, string.Format(Resources.Error_ParameterIsLessThanZeroWValue, "offset", offset));

            // Empty content returns null only after both arguments have been range-checked.
            if (BinaryContent == null) return null;
            if (IsString)
            {
                // For text, Length counts characters, so the byte bound is Length * 2: with Length
                // 5, offset 6 and length 4 (10 bytes) passes, length 5 throws.
                if (offset > Length*2)
                   throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterIsInvalidEob, "offset", offset));
                if (offset + length > Length*2)
                     throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterIsInvalidEob, "offset + length", offset + length));
            }
            else
            {
                if (offset > Length)
                    throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterIsInvalidEob, "offset", offset));
                if (offset + length > Length)
                    throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterIsInvalidEob, "offset + length", offset + length));
            }

            var buffer = new byte[length];
            using (var ms = new MemoryStream(buffer))
                ms.Write(BinaryContent, offset, length);
          
            return buffer;
        }

        public override async Task SaveAsync<TC>(TC context)
        {
            // Asynchronous saving is not offered; content is persisted through SaveLocked.
            throw new NotSupportedException();
        }

        protected override void RegisterAccessorsWithCache(IBraraVioCache localCache)
        {
            // Registers a cache creator for IEnumerable<IAccessVector> entries keyed by the id of
            // the object the vectors refer to.
            var creator = Scope.Resolve<ICacheDescriptor>(new TypedParameter(typeof (Type),
                                                                             typeof (
                                                                                 IEnumerable<IAccessVector>)));
            creator.Creator = key =>
                                  {
                                          // A key may be a Guid or a Guid string; any other type
                                          // or an unparsable string leaves Guid.Empty and is
                                          // rejected below.
                                          var guid = Guid.Empty;
                                          if (key is string)
                                              Guid.TryParse(key.ToString(), out guid);
                                          else if (key is Guid)
                                          {
                                              var id = (Guid)key;
                                              guid = id;
                                          }

                                          if (guid == Guid.Empty)
                                              throw new ArgumentException("An empty Guid is NOT a valid key");

                                          using (var context = CreateSafeDataContext<DataContext>())
                                          {
                                              // ToList runs the query before the context is
                                              // disposed at the end of the using block.
                                              var result = context.AccessVectors.Where(p=> p.ReferenceObjectId == guid).ToList().AsEnumerable();
                                              // The creator also stores the result in LocalCache
                                              // under the parsed guid before returning it.
                                              LocalCache.Put<IEnumerable<IAccessVector>>(result.AsEnumerable(), guid);
                                              return result.AsEnumerable();
                                          }
                                  };

            // Entries expire after the metadata instance's CacheExpiration, read as seconds.
            creator.Lifetime = TimeSpan.FromSeconds(MetadataInstance.CacheExpiration);
            LocalCache.RegisterCache<IEnumerable<IAccessVector>>(creator);
        }
       
        public override string ToString()
        {
            return string.Format("BinaryObject: {0}|{1}|Length={2}|IsString={3}", ObjectId, Name, Length, IsString);
        }

        public void Write(int offset, int length, string data)
        {
            // Offset and length are in characters; the row must already exist (UniqueId not 0),
            // and binary content cannot be overwritten with text.
            _logger.Debug(string.Format("Attempting to write a string of {0} length to offset {1}", length, offset));
            if (UniqueId == 0)
                throw new EntityNotFoundException(ObjectId, Resources.Error_BinObjectMustExistForWriting);
            Guard.ArgumentIsInRange(length, 0, string.Format(Resources.Error_ParameterIsLessThanZeroWValue, "length", length));
            Guard.ArgumentIsInRange(offset, 0, string.Format(Resources.Error_ParameterIsLessThanZeroWValue, "offset", offset));
      
            if (!IsString && Content != null)
                throw new NotSupportedException(Resources.Error_ChangeTypeNotSupported);

            // Empty content accepts a write only at offset 0, so a string cannot start with a gap.
            if (Content == null && offset > 0)
                throw new ArgumentOutOfRangeException(string.Format("The given 'offset: {0}' is invalid", offset));

            try
            {
                var buffer = Encoding.Unicode.GetBytes(data);
                // Multiplying as long keeps the doubled offset from wrapping before it is compared
                // with int.MaxValue.
                long oOffset = offset * 2L;
                
                if (oOffset > int.MaxValue)
                    throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterExceedsMaximum, "offset"));

                // The byte count is capped at the encoded data, so length 10 with data "abc"
                // writes only 6 bytes.
                long oLength = Math.Min(length * 2L, buffer.Length);

                if (oLength > int.MaxValue)
                    throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterExceedsMaximum, "length"));

                if(oOffset + oLength > int.MaxValue)
                    throw new ArgumentOutOfRangeException(string.Format(Resources.Error_ParameterExceedsMaximum, "offset + length"));

                int oldLength = BinaryContent == null ? 0 : BinaryContent.Length;
                // Content grows only when the write ends past the current end. Example: 20 bytes
                // (10 characters), offset 8, data "abcd" ends at byte 24, so the buffer becomes 24
                // bytes and Length 12.
                var newLength = Math.Max(oldLength, ((offset * 2) + oLength));

                // In-place overwrite: the array size, Length and IsString stay unchanged.
                if (newLength <= oldLength)
                {
                    #region write to same size as before
                    // Null content reaches here only when nothing is written, and then an empty
                    // array is stored.
                    if (BinaryContent == null)
                        BinaryContent = new byte[newLength];

                    using (var ms = new MemoryStream(BinaryContent))
                    {
                        ms.Seek(oOffset, SeekOrigin.Begin);
                        ms.Write(buffer, 0, (int)oLength);
                    }

                    // The in-place write changes the array's contents without reassigning
                    // BinaryContent, so the change is flagged here.
                    IsModified = true;
                    #endregion
                }
                else
                {
                    #region re-dimension
                    // The old bytes are copied first and the new data is laid over them from the
                    // offset.
                    var newBuffer = new byte[newLength];

                    using (var ms = new MemoryStream(newBuffer))
                    {
                        if (BinaryContent != null)
                            ms.Write(BinaryContent, 0, BinaryContent.Length);

                        ms.Seek(oOffset, SeekOrigin.Begin);
                        ms.Write(buffer, 0, (int) oLength);
                    }

                    BinaryContent = newBuffer;
                    // A first write into empty content is what makes the object a string.
                    IsString = true;

                    Length = (int)(newLength/2);
                    #endregion
                }

                // The change is persisted under the row lock; any failure is logged with the
                // character arguments and rethrown.
                SaveLocked();
            }
            catch (Exception e)
            {
                _logger.Error(e, string.Format("FAILED writing a string [offset={0}, length={1}]", offset, length));
                throw;
            }
        }
         
        private void SaveLocked()
        {
            // Lock(context) throws if another writer holds the row. LockedBy is then nulled on the
            // entity, so the same save that stores the content also clears the lock column inside
            // the transaction.
            using (var context = this.CreateSafeDataContext<DataContext>())
            {
                DbContextTransaction trx = null;
                try
                {
                    Lock(context);
                    LockedBy = null;

                    trx = context.BeginTransaction();
                    Save(context);
                    context.SaveChanges();

                    trx.Commit();
                    // Clearing the flag after commit means the finally block skips Unlock; on
                    // failure the flag stays set and the finally releases the row with a separate
                    // UPDATE.
                    IsLocked = false;
                }
                catch
                {
                    if (trx != null)
                        trx.Rollback();
                    throw;
                }
                finally
                {
                    if(IsLocked)
                        Unlock(context);
                }
            }
        }

        public void WriteBytes(ref byte[] data)
        {
            // Text content cannot be replaced with bytes once set; empty binary content may become
            // either type.
            if (IsString && BinaryContent != null)
                throw new NotSupportedException(Resources.Error_ChangeTypeNotSupported);

            // Null or empty data resets the content to null and Length to 0 rather than storing an
            // empty array.
            if (data == null || data.Length == 0)
            {
                _logger.Debug(string.Format("Resetting content to null [{0}|IsString={1}]", ObjectId, IsString));

                BinaryContent = null;
                Length = 0;
            }
            else
            {
                _logger.Debug(string.Format("Writing binary data of length {0} [{1}|IsString={2}]", data.Length, ObjectId, IsString));
                var length = data.Length;
                
                // The data is copied so later changes to the caller's array do not reach the
                // stored content; the ref argument itself is not reassigned.
                BinaryContent = new byte[length];
                data.CopyTo(BinaryContent, 0);
                
                Length = length;
            }

            SaveLocked();
        }

        /// <summary>
        /// _syncObject serialises Lock and Unlock on this instance. The Find check makes both throw
        /// when the row is missing from the store; Lock also throws when another writer holds the row.
        /// </summary>
        private void Lock(DataContext context)
        {
            lock (_syncObject)
            {
                #region validation
                if (context.BinaryObjects.Find(ObjectId) == null)
                    throw new EntityNotFoundException(ObjectId, Resources.Error_BinObjectMustExistForWriting);
                #endregion

                // The UPDATE works as a compare-and-set in the database: zero affected rows means
                // LockedBy was already set by another writer.
                if (SqlHelper.ExecuteCommand( "UPDATE [org].[BinaryObjects] SET [LockedBy] = N'" + context.CurrentUser.ObjectId + "'"
                                        + " WHERE [ObjectId] = N'" + ObjectId + "' AND [LockedBy] IS NULL", context) == 0)
                    throw new InvalidOperationException(string.Format("BinaryObject {0} is locked by another writer.", ObjectId));
                IsLocked = true;
            }
        }

        public void Unlock()
        {
            _logger.Debug(string.Format("Unlocking {0}", ObjectId));
            try
            {
                // Opens its own context, like Lock(); failures are logged and rethrown.
                using (DataContext context = CreateSafeDataContext<DataContext>())
                    Unlock(context);
            }
            catch (Exception e)
            {
                _logger.Error(e, string.Format("FAILED locking BinaryObject {0}", ObjectId));
                throw;
            }
        }

        private void Unlock(DataContext context)
        {
            lock (_syncObject)
            {
                #region validation
                if (context.BinaryObjects.Find(ObjectId) == null)
                    throw new EntityNotFoundException(ObjectId, Resources.Error_BinObjectMustExistForWriting);
                #endregion

                // LockedBy is cleared without checking which user set it.
                SqlHelper.ExecuteCommand(string.Format("UPDATE [org].[BinaryObjects] SET [LockedBy] = NULL WHERE [ObjectId] = N'{0}'", ObjectId), context);
                IsLocked = false;
            }
        }

        public BinaryObject(){}
        /// <summary>
        /// Sets only the name; ObjectId is left to the base entity.
        /// </summary>
        public BinaryObject(string name) : this()
        {
            Name = name;
        }

        /// <summary>
        /// Assigns a known ObjectId, which Lock, Unlock and the writes use to find the row.
        /// </summary>
        public BinaryObject(Guid objectId, string name)
            : this(name)
        {
            ObjectId = objectId;
        }
        
        [NotMapped]
        private bool IsLocked
        {
            get { return _isLockedInternal != 0; }
            // The value is written with Interlocked.Exchange so the update to the int field is
            // atomic.
            set
            {
                var comparand = value ? 1 : 0;
                while (Interlocked.Exchange(ref _isLockedInternal, value ? 1 : 0) != comparand)
                    Thread.SpinWait(100);
            }
        }
    }
}
