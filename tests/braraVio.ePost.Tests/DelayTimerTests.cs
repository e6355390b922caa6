using System;
using System.Threading;
using Xunit;

namespace braraVio.ePost.Tests
{
    public sealed class DelayTimerTests
    {
        /// <summary>
        /// The filing view touches the timer on every selection change; it fires once, after the
        /// last touch and its interval.
        /// </summary>
        [Fact]
        public void Several_touches_fire_once_after_the_last()
        {
            var timer = new DelayTimer(TimeSpan.FromMilliseconds(300));
            var fired = 0;
            var lastTouch = DateTime.MinValue;
            var firedAt = DateTime.MinValue;
            timer.Elapsed += (sender, e) => { firedAt = DateTime.Now; Interlocked.Increment(ref fired); };

            for (var i = 0; i < 4; i++)
            {
                timer.Touch();
                lastTouch = DateTime.Now;
                Thread.Sleep(100);
            }
            Thread.Sleep(700);

            Assert.Equal(1, fired);
            Assert.True(firedAt - lastTouch >= TimeSpan.FromMilliseconds(250));
        }
    }
}
