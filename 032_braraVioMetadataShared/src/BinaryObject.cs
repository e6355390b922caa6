/*
 * Holds a stored binary or text object as a titled entity: raw bytes, a length, a flag saying
 * whether the bytes are UTF-16 text, and read and write permissions kept both as a lazily loaded
 * object and as its id. Content turns the bytes into a string or a fresh byte array. The id
 * setters drop a cached permission whose id no longer matches, and the permission getters reload
 * it on demand. The lock and ranged read and write members throw NotSupportedException.
 */
using log4net;
using Newtonsoft.Json;
using braraVio.Common.ComponentModel;
using braraVio.Common.Diagnostics;
using braraVio.Common.Extensions;
using braraVio.Data.Contracts;
using braraVio.Data.Contracts.Entity;
using braraVio.Data.Shared;
using braraVio.Metadata.Contracts;
using braraVio.Security.Contracts;
using System;
using System.ComponentModel;
using System.Text;

namespace braraVio.Metadata.Shared
{
	public class BinaryObject : BaseWithTitle, IBinaryObject
	{
		private static readonly ILog _logger = typeof(BinaryObject).Logger();

		/// <summary>
		/// Raw stored bytes; for text they are UTF-16 (Encoding.Unicode), so "AB" takes four bytes.
		/// </summary>
		private byte[] _binaryContent;
		private bool _isString;
		private int _length;
		private IPermission _readPermission;
		private IPermission _writePermission;
		/// <summary>
		/// The two id fields and the cached permission objects above are kept in step by the four
		/// permission properties, and an id of Guid.Empty counts as no permission.
		/// </summary>
		private Guid? _writePermissionObjectId;
		private Guid? _readPermissionObjectId;

		#region public properties

		public override string GroupName
		{
			get
			{
				// The prefix is fixed to "BinaryObject." rather than taken from GetType(), so any
				// subclass shares the same group name pattern.
				return "BinaryObject." + ObjectId.ToStringWithoutBraces();
			}
		}

		public object Content
		{
			get
			{
				if (IsString)
				{
					// For text the whole array is decoded and Length is not used.
					return BinaryContent == null ? null : Encoding.Unicode.GetString(BinaryContent);
				}

				if (BinaryContent == null)
				{
					return null;
				}

				// Copies the first Length bytes into a new array so the caller gets its own copy;
				// BinaryContent must hold at least Length bytes or the Write call throws, and a
				// Length of 0 gives an empty array.
				byte[] bytes = new byte[Length];

				using (var memoryStream = new System.IO.MemoryStream(bytes))
				{
					memoryStream.Write(BinaryContent, 0, Length);
					return bytes;
				}
			}
		}

		internal byte[] BinaryContent
		{
			get
			{
				return _binaryContent;
			}
			set
			{
				_binaryContent = value;
				OnPropertyChanged(nameof(BinaryContent));
			}
		}

		public string DisplayName
		{
			get
			{
				return Title;
			}
		}

		public bool IsString
		{
			get
			{
				return _isString;
			}
			internal set
			{
				SetPropertyValue(ref _isString, value, nameof(IsString));
			}
		}

		public int Length
		{
			get
			{
				return _length;
			}
			set
			{
				SetPropertyValue(ref _length, value, nameof(Length));
			}
		}

		public IPermission ReadPermission
		{
			get
			{
                // A cached permission wins; otherwise it is loaded by id from the security data
                // facade and cached.
                if (_readPermission != null)
                {
                    return _readPermission;
                }

                if (!_readPermissionObjectId.HasValue || _readPermissionObjectId == Guid.Empty)
                {
                    return null;
                }

				// Without a registered ISecurityContext nothing is cached, so the lookup is tried
				// again on every read; the service must also implement ISharedSecurityContext or
				// the cast throws InvalidCastException.
				if (ComponentFactory.HasService<ISecurityContext>())
				{
					_readPermission = ((ISharedSecurityContext)ComponentFactory.GetService<ISecurityContext>()).SecurityDataFacade.GetPermission(_readPermissionObjectId.Value, true);
				}

				return _readPermission;
			}
			set
			{
                // Clearing the permission also clears its id, so the getter cannot reload it
                // later; both changes are notified under the ReadPermission name.
                if (value == null)
                {
                    SetPropertyValue(ref _readPermission, null, nameof(ReadPermission));
                    SetPropertyValue(ref _readPermissionObjectId, default(Guid?), nameof(ReadPermission));
                    return;
                }

				SetPropertyValue(ref _readPermission, value, nameof(ReadPermission));
				SetPropertyValue(ref _readPermissionObjectId, value.ObjectId, nameof(ReadPermission));
			}
		}

		public Guid? ReadPermissionObjectId
		{
			get
			{
				return _readPermissionObjectId;
			}
			set
			{
				SetPropertyValue(ref _readPermissionObjectId, value, nameof(ReadPermissionObjectId));

				// An id that differs from the cached permission's id, including null, drops the
				// cache so the next ReadPermission read loads the permission for the new id.
				if (_readPermission != null && _readPermission.ObjectId != value)
				{
					_readPermission = null;
				}
			}
		}

		public IPermission WritePermission
		{
			get
			{
                if (_writePermission != null)
                {
                    return _writePermission;
                }

                if (!_writePermissionObjectId.HasValue || _writePermissionObjectId == Guid.Empty)
                {
                    return null;
                }

				// Same lazy load and caching rules as ReadPermission.
				if (ComponentFactory.HasService<ISecurityContext>())
				{
					_writePermission = ((ISharedSecurityContext)ComponentFactory.GetService<ISecurityContext>()).SecurityDataFacade.GetPermission(_writePermissionObjectId.Value, true);
				}

				return _writePermission;
			}
			set
			{
                // As with ReadPermission, null clears both the id and the cached object.
                if (value == null)
                {
                    SetPropertyValue(ref _writePermissionObjectId, default(Guid?), nameof(WritePermission));
                    SetPropertyValue(ref _writePermission, null, nameof(WritePermission));
                    return;
                }

                SetPropertyValue(ref _writePermission, value, nameof(WritePermission));
				SetPropertyValue(ref _writePermissionObjectId, value.ObjectId, nameof(WritePermission));
			}
		}

		public Guid? WritePermissionObjectId
		{
			get
			{
				return _writePermissionObjectId;
			}
			set
			{
				SetPropertyValue(ref _writePermissionObjectId, value, nameof(WritePermissionObjectId));

				// Same cache drop as ReadPermissionObjectId.
				if (_writePermission != null && _writePermission.ObjectId != value)
				{
					_writePermission = null;
				}
			}
		}

		#endregion

		#region public methods

		protected override IPropertyGroup LoadPropertyGroup()
		{
			// Builds the group locally from ObjectId and GroupName, without consulting any data
			// facade.
			return new PropertyGroup(ObjectId, GroupName);
		}

		public void Lock()
		{
			// Locking is not supported here: Lock, Unlock and the LockedBy getter each throw
			// NotSupportedException, as do the ranged Read and Write members below.
			throw new NotSupportedException();
		}

		public Guid? LockedBy
		{
			get
			{
				throw new NotSupportedException();
			}
		}

		public string Read(int offset, int length)
		{
			throw new NotSupportedException();
		}

		public byte[] ReadBytes(int offset, int length)
		{
			throw new NotSupportedException();
		}

		public void Unlock()
		{
			throw new NotSupportedException();
		}

		public void Write(int offset, int length, string data)
		{
			throw new NotSupportedException();
		}

		public void WriteBytes(ref byte[] data)
		{
			throw new NotSupportedException();
		}
		#endregion

		/// <summary>
		/// Explicit IDataEntityBase.IsNew forwards to the inherited IsNew.
		/// </summary>
		bool IDataEntityBase.IsNew => IsNew;
	}
}
