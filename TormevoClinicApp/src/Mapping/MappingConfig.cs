using AutoMapper;

namespace Tormevo.Clinic.App.Mapping
{
    /// <summary>
    /// The configuration currently has no maps defined.
    /// </summary>
    public static class MappingConfig
    {
        public static MapperConfiguration Configure()
        {
            var config = new MapperConfiguration(cfg =>
            {
            });

            return config;
        }
    }
}
