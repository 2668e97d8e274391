/*
 * Runs the compiled broker as a separate Mono process against a fresh temporary folder tree. The
 * constructor creates the root, input and preserved folders and picks a loopback port for the end
 * point. StartStub launches the Python pricing script on that port and waits until it accepts
 * connections. WriteInput places request files built with Item and Request, RunBroker waits for
 * the broker to exit, and Output and Entry read back the JSON it wrote. Dispose kills the script
 * and deletes the whole tree.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Web.Script.Serialization;

namespace HMDynamicPriceBroker.Tests
{
    /// <summary>
    /// One broker run in a folder of its own: the input and preserved folders, the log, and the
    /// pricing stand-in from stubs/pricing started with the options a test asks for.
    /// </summary>
    public sealed class BrokerTestRun : IDisposable
    {
        public const string InputPrefix = "HM_DYN_PRICE_FETCH_INPUT";
        /// <summary>
        /// The folder paths end in "/" so callers can append a file name directly, as OutputPath
        /// and the marker checks do.
        /// </summary>
        public readonly string Root, InputFolder, PreservedFolder, LogPath;
        public readonly string EndPoint;
        /// <summary>A broker still running after this long is ended, and RunBroker gives -1.</summary>
        public int TimeoutSeconds = 300;
        Process stub;

        public BrokerTestRun()
        {
            // A GUID in "N" form gives each run its own folder, so test classes running side by
            // side never share files.
            Root = Path.Combine(Path.GetTempPath(), "broker-test-" + Guid.NewGuid().ToString("N"));
            InputFolder = Path.Combine(Root, "in") + "/";
            PreservedFolder = Path.Combine(Root, "out") + "/";
            LogPath = Path.Combine(Root, "broker.log");
            Directory.CreateDirectory(InputFolder);
            Directory.CreateDirectory(PreservedFolder);
            // Only the port is chosen here; nothing listens on it until StartStub runs, and the
            // unreachable-end-point test relies on that.
            EndPoint = "http://127.0.0.1:" + FreePort() + "/price";
        }

        public static int FreePort()
        {
            // Binding port 0 lets the system pick an unused loopback port; the listener is stopped
            // so the stub can bind it.
            TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        static string RepoFile(string relative)
        {
            // Walks up from the test binaries' folder through each parent; GetDirectoryName gives
            // null past the root, ending the loop.
            for (string dir = AppDomain.CurrentDomain.BaseDirectory; dir != null; dir = Path.GetDirectoryName(dir))
                if (File.Exists(Path.Combine(dir, relative)))
                    return Path.Combine(dir, relative);
            throw new FileNotFoundException(relative);
        }

        public void StartStub(string options = "")
        {
            int port = new Uri(EndPoint).Port;
            stub = Process.Start(new ProcessStartInfo("python3",
                "\"" + RepoFile("stubs/pricing/pricing_server.py") + "\" --port " + port + " " + options) { UseShellExecute = false });
            // Tries up to 100 connects, 100 ms apart, so about 10 seconds, and returns on the
            // first that succeeds.
            for (int tries = 0; tries < 100; tries++)
            {
                try { using (new TcpClient("127.0.0.1", port)) return; }
                catch (SocketException) { System.Threading.Thread.Sleep(100); }
            }
            throw new TimeoutException("pricing stand-in did not start");
        }

        public void WriteInput(string suffix, string json)
        {
            // Every input shares one base name and differs only in its suffix, e.g. "1" gives
            // HM_DYN_PRICE_FETCH_INPUT_0123456789.txt.1.
            File.WriteAllText(Path.Combine(InputFolder, InputPrefix + "_0123456789.txt." + suffix), json);
        }

        public static string Item(int number, string product, params string[] options)
        {
            List<string> codes = new List<string>();
            foreach (string code in options)
                codes.Add("{\"Code\":\"" + code + "\"}");
            return "{\"LineItemNumber\":\"" + number + "\",\"LineItemIdentifier\":\"L" + number + "\",\"GSAInd\":\"N\",\"ProductNumber\":\""
                + product + "\",\"OptionList\":[" + string.Join(",", codes) + "]}";
        }

        public static string Request(params string[] items)
        {
            return "{\"OrderLineItemList\":[" + string.Join(",", items) + "]}";
        }

        public int RunBroker(params string[] args)
        {
            // With no arguments the broker gets six defaults in this order: log, input folder,
            // preserved folder, input prefix, output prefix, end point.
            if (args.Length == 0)
                args = new[] { LogPath, InputFolder, PreservedFolder, InputPrefix, "HM_DYN_PRICE_FETCH_OUTPUT", EndPoint };
            ProcessStartInfo start = new ProcessStartInfo("mono",
                "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "HMDynamicPriceBroker.exe") + "\" \"" + string.Join("\" \"", args) + "\"")
            { UseShellExecute = false };
            // MONO_IOMAP=all has Mono resolve paths case-insensitively and accept backslash
            // separators.
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (Process broker = Process.Start(start))
            {
                // WaitForExit returns false once TimeoutSeconds pass; the broker is then killed so
                // a hung run fails its exit-code check instead of blocking.
                if (broker.WaitForExit(TimeoutSeconds * 1000))
                    return broker.ExitCode;
                broker.Kill();
                return -1;
            }
        }

        /// <summary>The dated output file of the payload in the given folder.</summary>
        public static string OutputPath(string folder)
        {
            return folder + "HM_DYN_PRICE_FETCH_OUTPUT_0123456789_" + DateTime.Now.ToString("dd-MM-yyyy") + ".txt";
        }

        /// <summary>The dated output file of the payload in the given folder, parsed.</summary>
        public Dictionary<string, object> Output(string folder)
        {
            // JavaScriptSerializer yields Dictionary<string, object> for JSON objects, nested ones
            // included, which is what Entry's cast depends on.
            return (Dictionary<string, object>)new JavaScriptSerializer().DeserializeObject(File.ReadAllText(OutputPath(folder)));
        }

        public static Dictionary<string, object> Entry(Dictionary<string, object> output, string key)
        {
            return (Dictionary<string, object>)output[key];
        }

        public void Dispose()
        {
            if (stub != null && !stub.HasExited)
                stub.Kill();
            // The recursive delete also removes the broker's log and output files.
            Directory.Delete(Root, true);
        }
    }
}
