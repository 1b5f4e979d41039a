/*
 * Tests ServiceFacade against a real WCF service: the fixture hosts VersionService on a free
 * loopback port, writes a copy of the test configuration with the placeholder endpoint address
 * replaced by the hosted one, and creates FacadeCaller in a new application domain that reads that
 * copy. The tests call through the returned proxy, so every facade call runs in that domain, and a
 * service fault comes back as the string "fault".
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using Tormevo.Clinic.App.Logging;
using Tormevo.Clinic.App.Services;
using Tormevo.Common.Enumerations;
using Tormevo.Common.WebServices;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    [ServiceContract]
    public interface IVersionService
    {
        [OperationContract]
        string GetStateApplicationVersion();

        [OperationContract]
        string Fail();
    }

    public class VersionService : IVersionService
    {
        public string GetStateApplicationVersion() => "7.1";

        public string Fail() => throw new InvalidOperationException("no version");
    }

    /// <summary>
    /// Calls through ServiceFacade inside an application domain of its own, whose configuration
    /// points the "VersioningService" endpoint at the hosted service (a loaded configuration
    /// cannot be changed under Mono).
    /// </summary>
    public sealed class FacadeCaller : MarshalByRefObject
    {
        public string Call(bool fail)
        {
            var logger = new AppLoggerFactory().Build<FacadeCaller>();
            // The endpoint name is read from the StringValue attribute on
            // ServiceEndpoints.Versioning.
            var serviceName = ServiceEndpoints.Versioning.GetAttributeValue<StringValueAttribute>();
            try
            {
                // CallAsync is waited on here so Call can hand a plain string back across the
                // domain boundary.
                return new ServiceFacade().CallAsync<IVersionService, string>(s => fail ? s.Fail() : s.GetStateApplicationVersion(),
                    logger, serviceName, ServiceCredentials.Anonymous).GetAwaiter().GetResult();
            }
            catch (FaultException)
            {
                // Fail throws in the service, and the second test expects that to surface here as
                // a FaultException.
                return "fault";
            }
        }
    }

    /// <summary>
    /// Hosts VersionService on a free loopback port.
    /// </summary>
    public sealed class VersionServiceHost : IDisposable
    {
        private readonly ServiceHost host;
        private readonly AppDomain domain;
        private readonly string configFile = Path.GetTempFileName();

        public VersionServiceHost()
        {
            // Binding to port 0 lets the system pick a free port, which is read and then released
            // for the service host.
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();

            var address = $"http://127.0.0.1:{port}/VersioningService";
            host = new ServiceHost(typeof(VersionService), new Uri(address));
            // An empty relative address puts the endpoint at the base address itself.
            host.AddServiceEndpoint(typeof(IVersionService), new BasicHttpBinding(), "");
            host.Open();

            // Only text equal to the placeholder address is replaced; if the test configuration
            // lacks it, the new domain keeps the old address.
            File.WriteAllText(configFile, File.ReadAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile)
                .Replace("http://127.0.0.1:1/VersioningService", address));
            domain = AppDomain.CreateDomain("facade", null, new AppDomainSetup
            {
                ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
                ConfigurationFile = configFile
            });
            // FacadeCaller derives from MarshalByRefObject, so this is a proxy and its calls run
            // inside the new domain.
            Caller = (FacadeCaller)domain.CreateInstanceAndUnwrap(typeof(FacadeCaller).Assembly.FullName, typeof(FacadeCaller).FullName);
        }

        public FacadeCaller Caller { get; }

        public void Dispose()
        {
            host.Close();
            File.Delete(configFile);
        }
    }

    /// <summary>
    /// IClassFixture shares one host, and so one domain, across both tests and disposes it after
    /// them.
    /// </summary>
    public class ServiceFacadeTests : IClassFixture<VersionServiceHost>
    {
        private readonly FacadeCaller caller;

        public ServiceFacadeTests(VersionServiceHost service) => caller = service.Caller;

        [Fact]
        public void A_call_reaches_the_service_of_the_configured_endpoint()
        {
            Assert.Equal("7.1", caller.Call(fail: false));
        }

        [Fact]
        public void A_fault_of_the_service_reaches_the_caller()
        {
            Assert.Equal("fault", caller.Call(fail: true));
        }
    }
}
