/*
 * Checks three validators: the e-mail attribute, ValidationManager over a whole object, and
 * RequiredIntegerRange given only a minimum.
 */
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

        [Fact]
        public void Validating_every_property_of_an_object_with_an_indexer_passes()
        {
            // An empty property name has ValidationManager check the whole object; null means no
            // message, and the test expects it even though the type carries an indexer beside
            // Name.
            Assert.Null(ValidationManager.Validate(string.Empty, new WithIndexer()));
        }

        private class WithIndexer
        {
            public string Name { get; set; } = "Ann";
            public string this[string columnName] => null;
        }
    }

    public class RequiredIntegerRangeTests
    {
        [Fact]
        public void A_value_below_the_only_bound_set_gets_the_range_message()
        {
            var validator = new RequiredIntegerRange { Minimum = 1 };

            // 0 is under Minimum 1, and the message still starts with the range text though no
            // maximum was set.
            Assert.StartsWith("Days must be between 1 and", validator.Validate("Days", 0));
        }
    }
}
