/*
 * Builds a new ClientCredentials with a fixed username and password on every call.
 */
using System.ServiceModel.Description;

namespace Tormevo.Clinic.App.Services
{
    public static class ServiceCredentials
    {
        public static ClientCredentials Anonymous()
        {
            return new ClientCredentials { UserName = { UserName = "<service-username>", Password = "<service-password>" } };
        }
    }
}
