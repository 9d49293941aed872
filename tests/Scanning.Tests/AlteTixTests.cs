using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using DornenoScanning;
using JoinNow;
using Xunit;

namespace Scanning.Tests
{
    public class AlteTixTests
    {
        static string[] Batches(string sFolder)
        {
            return Directory.Exists(sFolder) ? Directory.GetFiles(sFolder, "*.tif") : new string[0];
        }

        [Fact]
        public void InitScansTheFeederIntoTheUsersFolderOnlyForASignedInUserUnlessHidden()
        {
            Environment.SetEnvironmentVariable("TWAINDOTNET_PAGES", TestPages.Feeder(TestPages.Page("one"), TestPages.Page("two")));
            string sRoot = Path.Combine(Path.GetTempPath(), "AlteTixScanSource");
            string sUserFolder = Path.Combine(sRoot, Environment.UserName);
            string[] asBefore = Batches(sUserFolder).Concat(Batches(sRoot)).ToArray();
            try
            {
                TestPages.SetServerSetting("UseSingleLogon", "0");
                Common.CurrentEnvironment.User = null;
                new global::AlteTix.AlteTix().init(false);
                Assert.Empty(Batches(sUserFolder).Except(asBefore));

                new global::AlteTix.AlteTix().init(true);
                string sHidden = Assert.Single(Batches(sRoot).Except(asBefore));

                TestPages.SetServerSetting("UseSingleLogon", "1");
                new global::AlteTix.AlteTix().init(false);
                string sBatch = Assert.Single(Batches(sUserFolder).Except(asBefore));
                using (Bitmap bmp = new Bitmap(sBatch))
                    Assert.Equal(2, bmp.GetFrameCount(FrameDimension.Page));
                File.Delete(sBatch);
                File.Delete(sHidden);
            }
            finally
            {
                TestPages.SetServerSetting("UseSingleLogon", null);
            }
        }

        [Fact]
        public void BlankPageThresholdsComeFromTheServerElse100()
        {
            Upload.ServerLocation = Environment.GetEnvironmentVariable("JOINNOW_SERVER");
            var app = new global::AlteTix.AlteTix();
            try
            {
                TestPages.SetServerSetting("BlankPageComplexity", "37");
                TestPages.SetServerSetting("BlankPageComplexityColor", "55");
                Assert.Equal(37, app.GetBlankPageComplexity());
                Assert.Equal(55, app.GetBlankPageComplexityColor());
            }
            finally
            {
                TestPages.SetServerSetting("BlankPageComplexity", null);
                TestPages.SetServerSetting("BlankPageComplexityColor", null);
            }
            Assert.Equal(100, app.GetBlankPageComplexity());
            Upload.ServerLocation = "http://127.0.0.1:9/nothing";
            Assert.Equal(100, app.GetBlankPageComplexityColor());
        }
    }
}
