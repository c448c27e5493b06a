using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using DalviMex.Interface;
using Microsoft.Win32;
using SolidWorks.Interop.sldworks;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DalviMex.Tests
{
    /// <summary>
    /// What the tests share: the library as the add-in creates it, a clean registry, and a user who
    /// answers the dialogs that the library opens.
    /// </summary>
    internal static class Env
    {
        /// <summary>
        /// cDalviMex the way the add-in creates it, on a stand-in host.
        /// </summary>
        public static IDalviMex Lib(SldWorks app, string version = "1.0.0.0")
        {
            RequireTempRegistry();
            return new cDalviMex(app, false, "PWSimExtender", version, "PWSimExtender v" + version, "help.pdf");
        }

        /// <summary>
        /// Removes what the tests write: the WellaLia keys, and the SolidLine data path of the product
        /// "DalviMexTests" (the SolidLine keys are shared with the add-in's tests).
        /// </summary>
        public static void ClearRegistry()
        {
            RequireTempRegistry();
            foreach (RegistryKey root in new[] { Registry.LocalMachine, Registry.CurrentUser })
            {
                root.DeleteSubKeyTree(@"SOFTWARE\WellaLia", false);
                using (RegistryKey key = root.OpenSubKey(@"SOFTWARE\SolidLine", true))
                    if (key != null) key.DeleteValue("DalviMexTests", false);
            }
        }

        /// <summary>The library reads and writes the registry: only Mono's file registry in a temp folder will do.</summary>
        private static void RequireTempRegistry()
        {
            string temp = Path.GetTempPath();
            if (!(Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH") ?? "").StartsWith(temp) || !Environment.GetFolderPath(Environment.SpecialFolder.Personal).StartsWith(temp))
                throw new InvalidOperationException("Run the tests with HOME and MONO_REGISTRY_PATH in a temp folder.");
        }

        private static readonly List<System.Windows.Forms.Timer> s_answering = new List<System.Windows.Forms.Timer>();

        /// <summary>Runs a piece of UI on a thread of its own and hands on what it threw.</summary>
        public static void Ui(Action action)
        {
            Exception error = null;
            Thread thread = new Thread(() =>
            {
                try { action(); } catch (Exception e) { error = e; }
                s_answering.ForEach(t => t.Dispose());
                s_answering.Clear();
            });
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
            thread.Join();
            if (error != null) throw new Exception("UI: " + error.Message, error);
        }

        /// <summary>
        /// Answers each dialog that opens while this Ui runs: the answer gets the form, and the form is
        /// closed afterwards if the answer left it open. Returns the number of dialogs answered so far.
        /// </summary>
        public static Func<int> AnswerDialogs(Action<Form> answer)
        {
            int count = 0;
            System.Windows.Forms.Timer timer = new System.Windows.Forms.Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
                if (dialog == null) return;
                count++;
                answer(dialog);
                if (!dialog.IsDisposed && dialog.Visible) dialog.Close();
            };
            timer.Start();
            s_answering.Add(timer);
            return () => count;
        }

        public static T Find<T>(Control parent, Func<T, bool> match = null) where T : Control
        {
            foreach (Control c in parent.Controls)
            {
                T found = c as T;
                if (found != null && (match == null || match(found))) return found;
                found = Find(c, match);
                if (found != null) return found;
            }
            return null;
        }
    }
}
