/*
 * Runs one xUnit check that an initialised licence object turns a registered key into an empty
 * code, then reports the demo level, no end date, no expiry and no error.
 */
using Xunit;

namespace M2FRoutines.Tests
{
    // The licence lookup as the add-in calls it: the licence component refuses every key.
    public class M2FLicenseTests
    {
        [Fact]
        public void LookupAnswersDemoAndRefusesTheKey()
        {
            var license = new M2FLicense();
            Assert.True(license.Init());

            var code = license.SetMailToFileLicense("Some User", "ABCD-1234");
            Assert.Equal("", code);
            // The empty code returned by the set call is fed back, as a caller would store it.
            Assert.Equal((long)M2FLicense.TMailToFileLicense.TMailToFileDemo, license.GetMailToFileLicense("Some User", code));
            Assert.False(license.HasEndDate());
            Assert.False(license.HasExpired());
            Assert.Equal("MailToFile Demo", license["Some User", code, "until", "since"]);
            Assert.Equal("", license.ErrorMsg());
        }
    }
}
