/*
 * Asynchronous startup sequence that asks the versioning service for the application version
 * through the service facade, using the versioning endpoint and anonymous credentials. On success
 * the version goes into Output and the result is marked completed. Any exception is logged and
 * recorded on the result instead of being thrown, so callers must check the result.
 */
using System;
using System.Threading.Tasks;
using Tormevo.Common.Enumerations;
using Tormevo.Common.Logging;
using Tormevo.Common.Sequences;
using Tormevo.Common.WebServices;
using Tormevo.Model;
using Tormevo.Clinic.App.Services;

namespace Tormevo.Clinic.App.Sequences.Startup
{
    public class GetSystemVersionSequence : AppSequenceBase, ISystemGetVersionSequence
    {
        private readonly IServiceFacade serviceFacade;
        private readonly ILogger logger;

        public GetSystemVersionSequence(IServiceFacade serviceFacade, ILoggerFactory loggerFactory) : base(loggerFactory)
        {
            this.serviceFacade = serviceFacade;
            this.logger = loggerFactory.Build(GetType());
        }

        public string Output { get; set; }

        public async Task<SequenceResult> ExecuteAsync()
        {
            var result = new SequenceResult();

            try
            {
                logger.Log(new LogMessage().ForMethod(nameof(ExecuteAsync)).WithDescription("Attempting to get system version from versioning service"));
                // The endpoint string is read from the StringValue attribute on the enum member,
                // and Anonymous is passed as a method group for the facade to call.
                // ConfigureAwait(false) lets the rest run without the captured context.
                var version = await serviceFacade.CallAsync<IVersioningDataService, string>(service => service.GetStateApplicationVersion(), logger, ServiceEndpoints.Versioning.GetAttributeValue<StringValueAttribute>(), ServiceCredentials.Anonymous).ConfigureAwait(false);
                logger.Log(new LogMessage().ForMethod("ExecuteAsync").WithLevel(LogLevel.Information).WithDescription($"Versioning service reports that system is at version {version}"));

                Output = version;

                result.Completed = true;
                return result;
            }
            catch (Exception ex)
            {
                LogException(logger, ex, "ExecuteAsync");
                result.FailedWithException(ex);

                return result;
            }
        }
    }
}
