/*
 * Disposable observer that takes archiving state change notifications for one fileable and reports
 * whether filing succeeded.
 */
using braraVio.ePost.Filing.Contexts;
using System;

namespace braraVio.ePost.Filing
{
	public interface IFilingObserver : IDisposable
	{
        void Notify(ArchivingStateChangedArgs args);
        IFileable Fileable { get; }
        bool IsFiledSuccessfully { get; }
    }
}
