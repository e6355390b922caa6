/*
 * Stopwatch-like contract: Start and Stop bracket an interval whose length Elapsed reports.
 */
using System;

namespace braraVio.Outlook.Synchronisation.API.Interfaces.Services.Watches
{
    public interface IExecutionTimer
    {
        TimeSpan Elapsed { get; }
        void Start();
        void Stop();
    } 
}
