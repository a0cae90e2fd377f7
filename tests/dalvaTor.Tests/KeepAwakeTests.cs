using System;
using System.Reflection;
using System.Threading;
using Xunit;

namespace dalvaTor.Tests
{
    public class KeepAwakeTests
    {
        // The program's own auto power-off counter (nt.Power, counted in seconds).
        static readonly Type Power = typeof(nt.AppManager).Assembly.GetType("nt.Power");

        static int Counter
        {
            get { return (int)Power.GetField("AutoPowerOffCnt", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null); }
            set { Power.GetMethod("SetCounter", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { value }); }
        }

        [Fact]
        public void HoldsTheAutoPowerOffCounterUntilTheLastOff()
        {
            KeepAwake keepAwake = new KeepAwake(new nt.AppManager(null));
            keepAwake.On();
            keepAwake.On();
            keepAwake.Off();
            Counter = 5;
            Thread.Sleep(3500);
            Assert.True(Counter > 5);

            keepAwake.Off();
            Counter = 5;
            Thread.Sleep(3500);
            Assert.Equal(5, Counter);

            // A surplus Off, with no thread left to take its signal, must not stop the next On.
            keepAwake.Off();
            keepAwake.On();
            Counter = 5;
            Thread.Sleep(3500);
            Assert.True(Counter > 5);
            keepAwake.Off();
        }
    }
}
