using System;
using System.ServiceModel.Description;
using System.Threading.Tasks;
using Tormevo.Common.Logging;

namespace Tormevo.Common.WebServices
{
    /// <summary>
    /// Calls a WCF service without the caller handling channels.
    /// </summary>
    public interface IServiceFacade
    {
        /// <summary>
        /// Runs <paramref name="call"/> on a channel to the client endpoint configured under
        /// <paramref name="serviceName"/>, authenticating with the credentials that
        /// <paramref name="credentials"/> builds, and returns what the call returns.
        /// </summary>
        Task<TResult> CallAsync<TService, TResult>(Func<TService, TResult> call, ILogger logger, string serviceName, Func<ClientCredentials> credentials);
    }
}
