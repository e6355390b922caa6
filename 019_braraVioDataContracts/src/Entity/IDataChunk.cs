/*
 * Describes one chunk of a chunked data transfer. The raw Data bytes are marked JsonIgnore, while
 * Base64Data, the buffer id, the chunk counters and IsLastChunk are JSON properties.
 */
#region Using Directives

using System;
using Newtonsoft.Json;

using braraVio.Common.Contracts.Json;

#endregion // Using Directives

namespace braraVio.Data.Contracts.Entity
{
	#region IDataChunk

	public interface IDataChunk: IJsonSerializable<IDataChunk>
	{
		[JsonProperty]
		string Base64Data { get; }

		[JsonProperty]
		Guid BufferObjectId { get; }

		[JsonProperty]
		int ChunksDone { get; set; }

		[JsonProperty]
		int ChunkSize { get; set; }

		[JsonProperty]
		int ChunksTotal { get; set; }

		[JsonIgnore]
		byte[] Data { get; set; }

		Guid DocumentObjectId { get; set; }

		[JsonProperty]
		bool IsLastChunk { get; set; }
	}

	#endregion // IDataChunk
}
