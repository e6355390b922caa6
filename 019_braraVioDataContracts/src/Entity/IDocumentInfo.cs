/*
 * Metadata of a stored document: type, status, ownership, lock holder, checksum, sizes, version,
 * link targets and thumbnail, plus its full-text index and keywords. The JSON attributes split the
 * members into two groups. Identity, status, sizes and timing go over the wire, while index data,
 * computed Is flags, StorageSize and LocalPath stay local.
 */
#region Using Directives

using System;
using System.Collections.Generic;

using braraVio.Data.Contracts.ComponentModel;
using braraVio.Data.Messages;

using Newtonsoft.Json;
#endregion // Using Directives

#pragma warning disable 1591

namespace braraVio.Data.Contracts.Entity
{
	public interface IDocumentInfo : IDataModificationInfo, IDataEntityBase
	{
		[JsonProperty]
		bool CanRead { get; set; }
		[JsonProperty]
		bool CanWrite { get; set; }
		[JsonProperty]
		string CreatedByName { get; }
		/// <summary>
		/// This CreatedOn repeats the inherited get-only member but adds a setter, so the setter is
		/// only reachable through IDocumentInfo.
		/// </summary>
		[JsonProperty]
		DateTime CreatedOn { get; set; }
		[JsonProperty]
		string DisplayName { get; }
		[JsonProperty]
		DateTime? DocumentCreationTime { get; set; }
		[JsonProperty]
		DateTime? DocumentModificationTime { get; set; }
		[JsonProperty]
		string DocumentLink { get; set; }
		[JsonProperty]
		DocumentType DocType { get; set; }
		[JsonProperty]
		Guid DocumentObjectId { get; set; }
		[JsonProperty]
		Guid? EntryObjectId { get; set; }
		[JsonProperty]
		Guid? FieldObjectId { get; set; }
		/// <summary>
		/// FulltextIndex, HasIndex, Index and the Is flags are excluded from JSON.
		/// </summary>
		[JsonIgnore]
		string FulltextIndex { get; set; }
		[JsonIgnore]
		bool HasIndex { get; }
		[JsonIgnore]
		IDocumentIndex Index { get; set; }
		[JsonIgnore]
		bool IsLink { get; }
		[JsonIgnore]
		bool IsLocked { get; }
		[JsonIgnore]
		bool IsNative { get; }
		[JsonIgnore]
		bool IsReadonly { get; }
		[JsonIgnore]
		bool IsUrl { get; }
		[JsonProperty]
		Guid? LockedBy { get; set; }
		[JsonProperty]
		string Md5Checksum { get; set; }
		[JsonProperty]
		string ModifiedByName { get; }
		[JsonProperty]
		DateTime? ModifiedOn { get; set; }
		[JsonProperty]
		Guid? OwnedBy { get; set; }
		[JsonProperty]
		DocumentStatus Status { get; set; }
		[JsonProperty]
		Guid StorageObjectId { get; set; }
		/// <summary>
		/// StorageSize is not serialized, while TotalSize is.
		/// </summary>
		[JsonIgnore]
		long StorageSize { get; set; }
		[JsonProperty]
		byte[] Thumbnail { get; set; }
		[JsonProperty]
		long TotalSize { get; set; }
		[JsonProperty]
		int Version { get; set; }

		#region Index-Manipulation

		void SetIndex(string index);

		#endregion // Index-Manipulation

		#region Owned Keywords

		/// <summary>
		/// Extension is serialized, but Keywords and LocalPath are not, so a receiver gets no
		/// keywords.
		/// </summary>
		[JsonProperty]
		string Extension { get; set; }

		[JsonIgnore]
		IEnumerable<string> Keywords { get; }

		[JsonIgnore]
		string LocalPath { get; set; }

		void AddKeyword(string keyword);
		void RemoveKeyword(string keyword);

		#endregion // Owned Keywords
	}
}
