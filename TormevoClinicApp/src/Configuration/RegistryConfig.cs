/*
 * Registers a custom URL scheme under HKEY_CLASSES_ROOT so that opening a link with that scheme
 * launches the application executable from the running assembly's folder, passing the link as its
 * argument. Configure calls EnsureXrnProtocolRegistered, which creates the scheme, shell, open and
 * command keys and writes each value only when it is missing, so existing entries are kept.
 */
using System.IO;
using Microsoft.Win32;
using System.Reflection;

namespace Tormevo.Clinic.App.Configuration {
    internal class RegistryConfig {
        public RegistryConfig(string uriScheme) {
            BaseKeyString = uriScheme;
        }

        public void Configure() {
            EnsureXrnProtocolRegistered();
        }

        private string BaseKeyString { get; }

        private const string CommandKeyValueName = "";
        /// <summary>
        /// {0} takes the folder; quoting both the path and %1 lets Windows pass the full link even
        /// when either contains spaces.
        /// </summary>
        private const string CommandKeyValueFormat = @"""{0}\Tormevo.Clinic.App.exe"" ""%1""";
        
        private static string CommandKeyValueValue {
            get {
                string directory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                return string.Format(
                  CommandKeyValueFormat,
                  directory
                );
            }
        }

        public void EnsureXrnProtocolRegistered() {
            string scheme = BaseKeyString;
            string commandKeyPath = BaseKeyString + @"\shell\open\command";

            using (RegistryKey basekey = Registry.ClassesRoot.CreateSubKey(scheme)) {
                if (basekey != null) {
                    if (basekey.GetValue("") == null)
                        basekey.SetValue("", "URL:" + BaseKeyString + " authenticate");
                    // An empty URL Protocol value is what marks the key to Windows as a URL
                    // protocol handler.
                    if (basekey.GetValue("URL Protocol") == null)
                        basekey.SetValue("URL Protocol", "");
                }
            }

            Registry.ClassesRoot.CreateSubKey(BaseKeyString + @"\shell");
            Registry.ClassesRoot.CreateSubKey(BaseKeyString + @"\shell\open");

            using (RegistryKey commandKey = Registry.ClassesRoot.CreateSubKey(commandKeyPath)) {
                if (commandKey != null) {
                    if (commandKey.GetValue("") == null) {
                        commandKey.SetValue(CommandKeyValueName, CommandKeyValueValue);
                    }
                }
            }
        }
    }
}
