/*
 * Checks DoLogin against the server's UseSingleLogon option. With the option off, a cleared user
 * stays null and no server object is set. With it on, the Windows user name is signed in and the
 * ODMA object shares the environment's server object. The finally block turns the option off again
 * for the other tests.
 */
using Xunit;

namespace JoinNow.Tests
{
    public class LoginTests
    {
        [Fact]
        public void DoLoginSignsTheWindowsUserInOnlyWhereTheServerAllowsSingleLogon()
        {
            JoinNowEnvironment oEnvironment = DocumentServer.Environment;
            DornenoOdmaClass oOdma = new DornenoOdmaClass();
            try
            {
                DocumentServer.SetOption("UseSingleLogon", false);
                oEnvironment.User = null;
                oOdma.DoLogin(0, true, true);
                Assert.Null(oEnvironment.User);
                Assert.Null(oOdma.ServerObject);

                DocumentServer.SetOption("UseSingleLogon", true);
                oOdma.DoLogin(0, true, true);
                Assert.Equal(System.Environment.UserName, oEnvironment.User.UserName);
                Assert.Same(oEnvironment.ServerObject, oOdma.ServerObject);
            }
            finally
            {
                DocumentServer.SetOption("UseSingleLogon", false);
            }
        }
    }
}
