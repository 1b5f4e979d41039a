using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Prism.Unity;
using Tormevo.Clinic.App.Logging;
using Tormevo.Clinic.App.Sequences;
using Tormevo.Clinic.App.Sequences.Startup;
using Tormevo.Common.Logging;
using Tormevo.Common.Sequences;
using Tormevo.Common.WebServices;
using Unity;
using Xunit;

namespace Tormevo.Clinic.App.Tests
{
    /// <summary>
    /// Runs the start-up version check the way the App builds it (in the application domain that
    /// VersionCheckServer.Check makes for it).
    /// </summary>
    public sealed class VersionCheck : MarshalByRefObject
    {
        public (bool Completed, bool Failed, Exception Exception, string Output) Run(string earlierOutput)
        {
            // As App.RegisterTypes registers them.
            var container = new UnityContainer();
            var registry = new UnityContainerRegistry(container);
            registry.RegisterSingleton<ILoggerFactory, AppLoggerFactory>();
            registry.RegisterSingleton<ISequenceFactory, AppSequenceFactory>();
            registry.RegisterSingleton<IServiceFacade, ServiceFacade>();
            registry.Register<ISystemGetVersionSequence, GetSystemVersionSequence>();

            var sequence = container.Resolve<ISequenceFactory>().BuildAsync<ISystemGetVersionSequence>();
            ((GetSystemVersionSequence)sequence).Output = earlierOutput;
            var (_, result, version) = sequence.ExecuteSequenceAsync().ThenGetOutputAsync<string>().GetAwaiter().GetResult();
            return (result.Completed, result.Failed, result.Exception, version);
        }
    }

    /// <summary>
    /// Starts the data-services stand-in (Tormevo.DataServicesServer.exe) on a free loopback port
    /// and runs version checks, each in an application domain whose configuration is the App's own
    /// with the data services at a given address (Mono reads a configuration once). The domains are
    /// unloaded only at the end: under Mono, a Unity container made in a new domain after another
    /// was unloaded crashes the runtime.
    /// </summary>
    public sealed class VersionCheckServer : IDisposable
    {
        private readonly Process server;
        private readonly List<(AppDomain Domain, string Config)> domains = new List<(AppDomain, string)>();

        public VersionCheckServer()
        {
            Address = FreeLoopbackAddress();
            var onMono = Type.GetType("Mono.Runtime") != null;
            server = Process.Start(new ProcessStartInfo(onMono ? "mono" : ServerExe, (onMono ? $"\"{ServerExe}\" " : "") + Address)
                { UseShellExecute = false, RedirectStandardOutput = true });
            server.StandardOutput.ReadLine(); // "Data services listening at ..." once the services are open
        }

        public string ServerExe { get; } = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tormevo.DataServicesServer.exe");

        public string Address { get; }

        public static string FreeLoopbackAddress()
        {
            var probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            var port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            return $"http://localhost:{port}/TormevoServices/";
        }

        public (bool Completed, bool Failed, Exception Exception, string Output) Check(string dataServicesAddress, string earlierOutput)
        {
            var config = Path.GetTempFileName();
            var appConfig = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tormevo.Clinic.App.exe.config");
            File.WriteAllText(config, File.ReadAllText(appConfig).Replace("http://localhost:8731/TormevoServices/", dataServicesAddress));
            var domain = AppDomain.CreateDomain("version-check", null, new AppDomainSetup { ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, ConfigurationFile = config });
            domains.Add((domain, config));
            // Mono's WCF finds the configured contract type by looking through the loaded
            // assemblies in load order and can't look through the App's (its WPF types need
            // PresentationFramework), so Tormevo.Model goes first.
            domain.Load(typeof(Tormevo.Model.IVersioningDataService).Assembly.FullName);
            var check = (VersionCheck)domain.CreateInstanceAndUnwrap(typeof(VersionCheck).Assembly.FullName, typeof(VersionCheck).FullName);
            return check.Run(earlierOutput);
        }

        public void Dispose()
        {
            foreach (var (domain, config) in domains)
            {
                File.Delete(config);
            }
            server.Kill();
            server.Dispose();
        }
    }

    public class VersionCheckTests : IClassFixture<VersionCheckServer>
    {
        private readonly VersionCheckServer server;

        public VersionCheckTests(VersionCheckServer server) => this.server = server;

        [Fact]
        public void The_version_check_reports_the_servers_version()
        {
            var check = server.Check(server.Address, null);

            Assert.True(check.Completed, check.Exception?.ToString());
            Assert.False(check.Failed);
            Assert.Equal(ConfigurationManager.OpenExeConfiguration(server.ServerExe).AppSettings.Settings["StateApplicationVersion"].Value, check.Output);
        }

        [Fact]
        public void Without_a_server_the_version_check_fails_and_keeps_its_output()
        {
            var check = server.Check(VersionCheckServer.FreeLoopbackAddress(), "earlier");

            Assert.True(check.Failed);
            Assert.False(check.Completed);
            Assert.NotNull(check.Exception);
            Assert.Equal("earlier", check.Output);
        }
    }
}
