/*
 * Registers one upload under key K1, lets a timer end it after 1500 ms, and runs
 * Common.WaitForUploads on an STA thread. The wait must return by itself no earlier than that end
 * and leave no uploads counted.
 */
using System;
using System.Diagnostics;
using System.Threading;
using Xunit;

namespace JoinNow.Tests
{
    public class WaitForUploadsTests
    {
        [Fact]
        public void TheWaitDialogClosesItselfOnceTheLastUploadEnds()
        {
            JoinNowEnvironment oEnvironment = DocumentServer.Environment;
            // Keeps a user who is already signed in and creates one only when there is none.
            oEnvironment.User = oEnvironment.User ?? new User("tester", "EN");
            Common.StartUploading("K1", "one.txt");
            // The timer's callback runs on a pool thread, so the upload ends while WaitForUploads
            // is blocked on its own thread.
            Timer oEnd = new Timer(state => Common.EndUploading("K1"), null, 1500, Timeout.Infinite);

            Stopwatch oWatch = Stopwatch.StartNew();
            Thread oThread = new Thread(Common.WaitForUploads);
            oThread.SetApartmentState(ApartmentState.STA);
            oThread.Start();

            Assert.True(oThread.Join(TimeSpan.FromSeconds(30)));
            oEnd.Dispose();
            // At least 1500 ms shows the wait did not return before the upload ended.
            Assert.True(oWatch.ElapsedMilliseconds >= 1500);
            Assert.Equal(0, Common.UploadsInProgress);
        }
    }
}
