/*
 * Defines a COM-visible contract under a fixed GUID, through which COM clients initialize, show,
 * run and close the search for a host application object.
 */
using braraVio.Interop.Data;
using System;
using System.Runtime.InteropServices;

namespace braraVio.Search.Automation
{
	[ComVisible(true), Guid("5F5E64C4-FFCE-4348-AD83-F6D8BB1177E3")]
	public interface IComAutomationProxy
	{
		void Initialize(braraVio.Interop.Data.Application application);
		void Show(braraVio.Interop.Data.Application application);
		void Run(braraVio.Interop.Data.Application application);
		void Close();
		bool IsInitialized();
	}
}
