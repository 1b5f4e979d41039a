/*
 * Declares Build, which yields an IConfigurationManager for reading and writing named settings.
 */
namespace Tormevo.Common.Configuration
{
    public interface IConfigurationManagerFactory
    {
        IConfigurationManager Build();
    }
}
