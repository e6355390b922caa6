/*
 * Asynchronous string store keyed by a string. SetAsync stores a token, GetAsync reads it and
 * DeleteAsync removes it. It is IDisposable, so its owner must dispose it.
 */
#region Using Directives

using System;
using System.Threading.Tasks;

#endregion // Using Directives

namespace braraVio.Data.Contracts
{
	#region ISecureStorageProvider

	public interface ISecureStorageProvider : IDisposable
	{
		Task DeleteAsync(string key);
		Task<string> GetAsync(string key);
		Task SetAsync(string key, string token);
	}

	#endregion // ISecureStorageProvider
}
