using Tormevo.Clinic.ViewModel;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class EmailValidatorAttributeTests
    {
        [Fact]
        public void An_address_with_capital_letters_is_valid()
        {
            var validator = new EmailValidatorAttribute();

            Assert.Equal(string.Empty, validator.Validate("Email", "John.Smith@Example.com"));
        }
    }

    public class RequiredIntegerRangeTests
    {
        [Fact]
        public void A_value_below_the_only_bound_set_gets_the_range_message()
        {
            var validator = new RequiredIntegerRange { Minimum = 1 };

            Assert.StartsWith("Days must be between 1 and", validator.Validate("Days", 0));
        }
    }
}
