// Stand-in for AutoUpdater.NET (not served): Start reads the update XML at the address it is given
// (an http(s) address or a file), compares its <version> with the running program's and raises
// CheckForUpdateEvent. Nothing is downloaded or installed: ShowUpdateForm only records the offer.
using System;
using System.Net.Http;
using System.Reflection;
using System.Threading.Tasks;
using System.Xml.Linq;

namespace AutoUpdaterDotNET
{
    public enum Mode { Normal, Forced, ForcedDownload }

    public class UpdateInfoEventArgs : EventArgs
    {
        public bool IsUpdateAvailable { get; set; }
        public string CurrentVersion { get; set; }
        public Version InstalledVersion { get; set; }
        public string DownloadURL { get; set; }
        public string ChangelogURL { get; set; }
        public bool Mandatory { get; set; }
        public Exception Error { get; set; }
    }

    public delegate void CheckForUpdateEventHandler(UpdateInfoEventArgs args);

    public static class AutoUpdater
    {
        public static bool LetUserSelectRemindLater { get; set; } = true;
        public static bool ReportErrors { get; set; }
        public static bool Synchronous { get; set; }
        public static bool Mandatory { get; set; }
        public static Mode UpdateMode { get; set; }
        public static bool RunUpdateAsAdmin { get; set; } = true;
        /// <summary>Version compared with the XML's; the entry assembly's when not set.</summary>
        public static Version InstalledVersion { get; set; }
        /// <summary>The last update offered through ShowUpdateForm.</summary>
        public static UpdateInfoEventArgs OfferedUpdate { get; private set; }
        public static event CheckForUpdateEventHandler CheckForUpdateEvent;

        public static void Start(string appCast)
        {
            if (Synchronous) Check(appCast);
            else Task.Run(() => Check(appCast));
        }

        static void Check(string appCast)
        {
            UpdateInfoEventArgs args;
            try
            {
                args = Read(appCast);
            }
            catch (Exception ex)
            {
                // A failed check offers no update; the error goes with the event (and to the trace when ReportErrors).
                if (ReportErrors) System.Diagnostics.Trace.TraceError("AutoUpdater: " + ex.Message);
                args = new UpdateInfoEventArgs { Error = ex };
            }
            CheckForUpdateEvent?.Invoke(args);
        }

        static UpdateInfoEventArgs Read(string appCast)
        {
            var uri = new Uri(appCast, UriKind.RelativeOrAbsolute);
            string xml;
            if (uri.IsAbsoluteUri && (uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps))
            {
                using var client = new HttpClient { Timeout = TimeSpan.FromSeconds(30) };
                xml = client.GetStringAsync(uri).GetAwaiter().GetResult();
            }
            else xml = System.IO.File.ReadAllText(uri.IsAbsoluteUri ? uri.LocalPath : appCast);

            var item = XDocument.Parse(xml).Root;
            var installed = InstalledVersion ?? (Assembly.GetEntryAssembly() ?? Assembly.GetExecutingAssembly()).GetName().Version;
            var current = (string)item.Element("version");
            return new UpdateInfoEventArgs
            {
                CurrentVersion = current,
                InstalledVersion = installed,
                DownloadURL = (string)item.Element("url"),
                ChangelogURL = (string)item.Element("changelog"),
                Mandatory = Mandatory || (bool?)item.Element("mandatory") == true,
                IsUpdateAvailable = Version.TryParse(current, out var v) && v > installed,
            };
        }

        /// <summary>Offers the update found by the check; the stand-in downloads and installs nothing.</summary>
        public static void ShowUpdateForm(UpdateInfoEventArgs args) => OfferedUpdate = args;
    }
}
