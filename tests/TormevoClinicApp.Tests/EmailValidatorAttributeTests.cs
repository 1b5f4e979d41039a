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
}
