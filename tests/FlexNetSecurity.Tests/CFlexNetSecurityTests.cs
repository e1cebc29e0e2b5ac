/*
 * Builds the object from character pointers pinned by fixed, then checks that Startup returns
 * false for an empty licence and for a port@host licence in both modes, and that Dispose
 * afterwards throws nothing.
 */
using FlexNetSecurity;
using Xunit;

namespace FlexNetSecurity.Tests
{
    public class CFlexNetSecurityTests
    {
        static unsafe CFlexNetSecurity Create(string licence)
        {
            fixed (char* l = licence, v = "8.1", f = "IQTL")
                return new CFlexNetSecurity(1, l, v, f);
        }

        [Theory]
        [InlineData("", false)]
        [InlineData("27000@licenceserver", true)]
        [InlineData("27000@licenceserver", false)]
        public void StartupRefusesAndDisposeAfterwardsIsQuiet(string licence, bool floating)
        {
            var security = Create(licence);
            Assert.False(security.Startup(floating, true));
            security.Dispose();
        }
    }
}
