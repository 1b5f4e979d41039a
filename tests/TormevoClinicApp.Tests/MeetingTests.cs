/*
 * Checks that Clone, cast back to Meeting, carries the DoNotShowVendorHeader flag into the copy.
 */
using Tormevo.Clinic.ViewModel;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class MeetingTests
    {
        [Fact]
        public void A_cloned_meeting_keeps_its_do_not_show_vendor_header_flag()
        {
            var meeting = new Meeting { DoNotShowVendorHeader = true };

            var copy = (Meeting)meeting.Clone();

            Assert.True(copy.DoNotShowVendorHeader);
        }
    }
}
