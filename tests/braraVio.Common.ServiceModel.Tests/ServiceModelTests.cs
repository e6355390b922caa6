/*
 * Two tests of the service-model helpers. A Ping body goes into a WCF Message and back in both
 * JSON and Binary mode, including a nested Ping held as object, and the mode is recorded in a
 * message property. A HeartbeatObserver polls a service whose IsAlive always fails, until it
 * raises HeartbeatFailed.
 */
using System;
using System.ServiceModel.Channels;
using System.Threading;
using braraVio.Common.ServiceModel;
using braraVio.Common.ServiceModel.ComponentModel;
using Xunit;

public class ServiceModelTests
{
    [Serializable]
    public class Ping : MessageBodyBase<Ping>
    {
        public string Text { get; set; }
        /// <summary>
        /// Payload is typed as object, so the round trip must bring back a Ping at run time, as
        /// IsType checks.
        /// </summary>
        public object Payload { get; set; }
    }

    private class DeadService : HeartbeatObservableBase
    {
        /// <summary>
        /// The count is raised with Interlocked because IsAlive may be called from the observer's
        /// own thread.
        /// </summary>
        public int Challenges;
        public override bool IsAlive() { Interlocked.Increment(ref Challenges); return false; }
    }

    [Theory]
    [InlineData(FormatterMode.JSON)]
    [InlineData(FormatterMode.Binary)]
    public void MessageBody_RoundTripsThroughAWcfMessage(FormatterMode mode)
    {
        var body = new Ping { Text = "Grüße", Payload = new Ping { Text = "inner" } };

        Message message = MessageFormatter.CreateMessage(MessageVersion.Default, "urn:ping", body, mode);
        var copy = MessageFormatter.CreateFromMessage<Ping>(message, true);

        Assert.Equal(mode.ToString(), message.Properties[MessageFormatter.Property]);
        Assert.Equal("Grüße", copy.Text);
        Assert.Equal("inner", Assert.IsType<Ping>(copy.Payload).Text);
    }

    [Fact]
    public void HeartbeatObserver_RaisesFailedAfterItsRetries()
    {
        var service = new DeadService { HeartbeatName = "portal", HeartbeatRetryLimit = 2 };
        HeartbeatEventArgs failed = null;
        var pending = 0;
        using var done = new ManualResetEventSlim();
        using var observer = new HeartbeatObserver(20);
        // pending counts how often HeartbeatSucceeded was raised.
        observer.HeartbeatSucceeded += (s, e) => pending++;
        // The handler keeps the event arguments and releases the wait, so the test does not need
        // to poll.
        observer.HeartbeatFailed += (s, e) => { failed = e; done.Set(); };
        observer.Add(service);

        observer.StartObserving();

        Assert.True(done.Wait(TimeSpan.FromSeconds(10)));
        observer.Stop();
        // The expected result is status Broken, exactly two IsAlive calls to match the retry limit
        // of 2, and one HeartbeatSucceeded, even though IsAlive never returned true.
        Assert.Equal((HeartbeatStatus.Broken, 2, 1), (failed.Status, service.Challenges, pending));
    }
}
