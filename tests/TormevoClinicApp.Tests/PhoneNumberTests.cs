/*
 * Checks that SetStringValue accepts a formatted ten-digit number and that the PhoneNumber then
 * reports itself valid.
 */
using Tormevo.Clinic.ViewModel;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class PhoneNumberTests
    {
        [Fact]
        public void A_ten_digit_number_is_valid()
        {
            var number = new PhoneNumber();

            Assert.True(number.SetStringValue("(555) 123-4567"));
            Assert.True(number.IsValid);
        }
    }
}
