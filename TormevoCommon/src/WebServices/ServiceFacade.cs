using System;
using System.ServiceModel;
using System.ServiceModel.Description;
using System.Threading.Tasks;
using Tormevo.Common.Logging;

namespace Tormevo.Common.WebServices
{
    /// <summary>
    /// Each call opens a channel from a new ChannelFactory for the endpoint configuration named by
    /// the service name (system.serviceModel/client in the application's config), runs the call
    /// off the caller's thread, then closes channel and factory; a failed call aborts them and
    /// rethrows.
    /// </summary>
    public class ServiceFacade : IServiceFacade
    {
        public async Task<TResult> CallAsync<TService, TResult>(Func<TService, TResult> call, ILogger logger, string serviceName, Func<ClientCredentials> credentials)
        {
            var factory = new ChannelFactory<TService>(serviceName);
            if (credentials != null)
            {
                // An endpoint holds one behavior per type, so the configured credentials are
                // replaced by the given ones.
                factory.Endpoint.Behaviors.Remove<ClientCredentials>();
                factory.Endpoint.Behaviors.Add(credentials());
            }

            logger.Log(new LogMessage().ForMethod(nameof(CallAsync)).WithLevel(LogLevel.Diagnostic)
                .WithDescription($"Calling {typeof(TService).Name} at {factory.Endpoint.Address}"));

            var channel = factory.CreateChannel();
            var communicationObject = (ICommunicationObject)channel;
            try
            {
                var result = await Task.Run(() => call(channel)).ConfigureAwait(false);
                communicationObject.Close();
                factory.Close();
                return result;
            }
            catch
            {
                communicationObject.Abort();
                factory.Abort();
                throw;
            }
        }
    }
}
