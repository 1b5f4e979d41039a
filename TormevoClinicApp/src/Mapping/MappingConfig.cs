/*
 * Builds an AutoMapper configuration whose setup lambda registers no maps at all.
 */
using AutoMapper;

namespace Tormevo.Clinic.App.Mapping
{
    public static class MappingConfig
    {
        public static MapperConfiguration Configure()
        {
            return new MapperConfiguration(cfg =>
            {
            });
        }
    }
}
