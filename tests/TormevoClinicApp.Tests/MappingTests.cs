/*
 * Checks that the App's AutoMapper configuration is valid and that the Ignore extension drops a
 * destination member from validation.
 */
using AutoMapper;
using Tormevo.Clinic.App.Mapping;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    public class MappingTests
    {
        [Fact]
        public void The_mapping_configuration_is_valid()
        {
            // Validation throws if any destination member is left unmapped.
            var config = MappingConfig.Configure();

            config.AssertConfigurationIsValid();
            Assert.NotNull(config.CreateMapper());
        }

        [Fact]
        public void Ignore_leaves_an_unmapped_member_out_of_validation()
        {
            var unmapped = new MapperConfiguration(cfg => cfg.CreateMap<Source, Destination>());
            var ignored = new MapperConfiguration(cfg => cfg.CreateMap<Source, Destination>().Ignore(d => d.Extra));

            // Destination.Extra has no matching Source member, so validation without Ignore
            // throws; with it, validation passes and Name is still copied by its matching name.
            Assert.Throws<AutoMapperConfigurationException>(() => unmapped.AssertConfigurationIsValid());
            ignored.AssertConfigurationIsValid();
            Assert.Equal("a", ignored.CreateMapper().Map<Destination>(new Source { Name = "a" }).Name);
        }

        public class Source
        {
            public string Name { get; set; }
        }

        public class Destination
        {
            public string Name { get; set; }
            public string Extra { get; set; }
        }
    }
}
