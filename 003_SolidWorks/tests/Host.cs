using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using System.Windows.Forms;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DraveTra.PWSimExtender.Tests
{
    /// <summary>
    /// The stand-in host as the program joins it: the CAD program with the Simulation add-in, a model
    /// file open, the add-in connected; a user who closes the dialogs; the licence server stand-in.
    /// </summary>
    internal static class Host
    {
        public const int Cookie = 1;

        /// <summary>The host; model is a file of models/, model text, or null for no document.</summary>
        public static SldWorks App(string model, bool simulation = true)
        {
            string temp = Path.GetTempPath();
            if (!(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") ?? "").StartsWith(temp) || !Environment.GetFolderPath(Environment.SpecialFolder.Personal).StartsWith(temp))
                throw new InvalidOperationException("Run the tests with HOME and MONO_REGISTRY_PATH in a temp folder.");
            OnUiThread(() => new Control().CreateControl());
            SldWorks swApp = new SldWorks();
            if (simulation)
                swApp.LoadSimulation();
            if (model != null)
            {
                string file = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "models", model);
                if (model.Contains("\n"))
                    File.WriteAllText(file = Path.GetTempFileName(), model);
                int errors = 0, warnings = 0;
                swApp.OpenDoc6(file, (int)swDocumentTypes_e.swDocPART, 0, "", ref errors, ref warnings);
            }
            return swApp;
        }

        public static SwAddin Connect(SldWorks swApp)
        {
            SwAddin addin = new SwAddin();
            addin.ConnectToSW(swApp, Cookie);
            return addin;
        }

        /// <summary>
        /// Runs the action on a UI thread of its own as the user: closes each dialog that opens. Returns
        /// what the user saw: the dialogs' types and the exceptions that reached the UI (with their stack).
        /// </summary>
        public static List<string> Ui(Action action)
        {
            List<string> seen = new List<string>();
            Exception error = null;
            // The licence dialog disposes itself while loading, which leaves Mono's modal loop of its
            // thread closing every later dialog at once: so it runs on a thread of its own.
            Thread thread = new Thread(() =>
            {
                Application.ThreadException += (s, e) => seen.Add(e.Exception.GetType().Name + " " + e.Exception.StackTrace);
                System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 300 };
                timer.Tick += (s, e) =>
                {
                    Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal);
                    if (dialog == null) return;
                    seen.Add(dialog.GetType().Name);
                    dialog.Close();
                };
                timer.Start();
                try { action(); } catch (Exception e) { error = e; }
                timer.Dispose();
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (error != null) throw new Exception("UI: " + error.Message, error);
            return seen;
        }

        static BlockingCollection<Action> ui;

        /// <summary>
        /// Runs the action on the one UI thread of the test run, as the host has one: Mono's WinForms
        /// posts a BackgroundWorker's progress and completion to the first UI thread of the process.
        /// </summary>
        public static void OnUiThread(Action action)
        {
            if (ui == null)
            {
                ui = new BlockingCollection<Action>();
                Thread thread = new Thread(() => { foreach (Action next in ui.GetConsumingEnumerable()) next(); }) { IsBackground = true };
                thread.SetApartmentState(ApartmentState.STA);
                thread.Start();
            }
            Exception error = null;
            using (ManualResetEvent done = new ManualResetEvent(false))
            {
                ui.Add(() => { try { action(); } catch (Exception e) { error = e; } done.Set(); });
                done.WaitOne();
            }
            if (error != null) throw new Exception("UI: " + error.Message, error);
        }

        /// <summary>Starts the licence server stand-in on a free loopback port; returns the process and its address.</summary>
        public static Process LicenseServer(out string address)
        {
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            address = "127.0.0.1:" + port;
            Process server = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseServer.exe") + "\" " + port)
                                           { UseShellExecute = false, RedirectStandardOutput = true });
            server.StandardOutput.ReadLine();
            return server;
        }
    }
}
