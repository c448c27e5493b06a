/*
 * Calls the DalviMex helper library against an SldWorks host object one call at a time, and prints
 * "name: result" for each call. Main first writes the registry keys, then builds the library and
 * passes each call through Job, which turns exceptions into text so that later calls still run.
 * The licence calls need a LicenseServer.exe child process on a free loopback port. They also run
 * on their own STA thread, where OnDialog timers close the modal dialogs. The last jobs drive the
 * library's forms through private members by reflection, and then DrawingRun.Run and the count of
 * host messages end the run.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Dynamic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using Timer = System.Windows.Forms.Timer;
using System.Windows.Forms;
using DalviMex;
using DalviMex.Interface;
using DalviMex.UI;
using Microsoft.Win32;
using SolidWorks.Interop.sldworks;

// The helper library on the stand-in host, one job after the other. Run it under Xvfb,
// with HOME and MONO_REGISTRY_PATH in a temp folder .
static class Program
{
    /// <summary>
    /// Runs one call and prints its result under the given name; a thrown exception is printed as
    /// "TypeName: message" instead, so one failing call does not stop Main.
    /// </summary>
    static void Job(string name, Func<object> job)
    {
        object result;
        try { result = job(); } catch (Exception e) { result = e.GetType().Name + ": " + e.Message; }
        // A string is itself an IEnumerable of chars, so it is excluded; without that check
        // "Shaft" would print as "S, h, a, f, t". Other sequences are joined, so a section array
        // prints as "Main, Paths".
        Console.WriteLine(name + ": " + (result is System.Collections.IEnumerable && !(result is string) ? string.Join(", ", ((System.Collections.IEnumerable)result).Cast<object>()) : result));
    }

    // Answers the next dialog: hands it to answer, then closes it if it is still open.
    static Timer OnDialog(Action<Form> answer)
    {
        // A Windows Forms timer raises Tick on its creating thread through the message loop, so it
        // still fires while ShowDialog's modal loop runs on that thread; it polls every 200 ms.
        Timer timer = new Timer { Interval = 200 };
        timer.Tick += (s, e) =>
        {
            // Takes the most recently opened form that is modal and visible; until one appears the
            // tick does nothing and the timer keeps polling.
            Form dialog = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Modal && f.Visible);
            if (dialog == null) return;
            // Disposing first means only the first dialog found is answered, and no later tick
            // reaches it while answer runs.
            timer.Dispose();
            answer(dialog);
            // If answer did not close the dialog, it is closed here, because an open modal dialog
            // keeps ShowDialog from returning and the job would never finish.
            if (!dialog.IsDisposed && dialog.Visible) dialog.Close();
        };
        timer.Start();
        // Returned so the caller's using disposes it, which stops polling when no dialog ever
        // opened.
        return timer;
    }

    /// <summary>
    /// The forms, dialogs and PropertyGrid below run on this thread, and Windows Forms expects a
    /// single-threaded apartment.
    /// </summary>
    [STAThread]
    static void Main()
    {
        SldWorks app = new SldWorks("27.0.0") { Language = "de" };
        // What the installers leave in the registry: the vendor keys, the licence server's host.
        foreach (string root in new[] { @"SOFTWARE\WellaLia", @"SOFTWARE\SolidLine" })
        {
            // CreateSubKey also opens a key that already exists, so reruns are harmless; the
            // handle is closed at once because only the key's existence is wanted.
            Registry.LocalMachine.CreateSubKey(root).Close();
            Registry.CurrentUser.CreateSubKey(root).Close();
        }
        Registry.LocalMachine.CreateSubKey(@"SOFTWARE\WellaLia").SetValue("hostname", "127.0.0.1");
        // Built after the registry keys exist; the same product name is passed again in later
        // calls.
        IDalviMex lib = new cDalviMex(app, false, "PWSimExtender", "1.0.0.0", "PWSimExtender v1.0.0.0", "help.pdf");
        // err and s are shared by all jobs as out and ref targets, so a ref call such as
        // UseFlexNet receives whatever text the previous job left in s.
        object[] err = null;
        string s = "";

        Job("host revision", () => app.RevisionNumber());
        Job("IsValidSWXVersion 2018-2020", () => lib.IsValidSWXVersion(2018, 2020, out err, "PWSimExtender"));
        // If err comes back null or shorter than two entries, the indexer throws and Job prints
        // the exception instead of the result.
        Job("IsValidSWXVersion 2015-2018 (not silent)", () => lib.IsValidSWXVersion(2015, 2018, out err, "PWSimExtender", false) + " " + err[1]);
        Job("IsValidSWXVersion 2021-2023", () => lib.IsValidSWXVersion(2021, 2023, out err, "PWSimExtender") + " " + err[0]);
        Job("IsSWXVersion 2019 / GetSWXVersion", () => lib.IsSWXVersion(2019) + " / " + lib.GetSWXVersion());

        Job("GetDataPath (nothing set)", () => lib.GetDataPath("PWSimExtender", out s) + " " + s);
        Job("SetDataPath /data/wellalia", () => lib.SetDataPath("PWSimExtender", "/data/wellalia"));
        Job("GetDataPath", () => lib.GetDataPath("PWSimExtender", out s) + " " + s);
        Job("SetDataPath2 /data/solidline", () => lib.SetDataPath2("PWSimExtender", "/data/solidline"));
        Job("GetDataPath2", () => lib.GetDataPath2("PWSimExtender", out s) + " " + s);

        // The code 12000 appears with two different strings, so the output shows whether the
        // string part changes the service pack results.
        foreach (var code in new[] { Tuple.Create(4500, "2010/100"), Tuple.Create(12000, "2019/200"), Tuple.Create(14000, "2021/90"), Tuple.Create(12000, "2017/100") })
            Job(code.Item1 + " " + code.Item2 + " service pack / 2 / year", () => lib.GetServicePack(code.Item1, code.Item2) + " / " + lib.GetServicePack2(code.Item1, code.Item2) + " / " + lib.GetVersionYear(code.Item1));

        bool expired = false;
        // Three version strings: a release, a beta stamped with today as yy.MM.dd, and a beta
        // stamped 90 days back. Each gets a new library because the version is a constructor
        // argument. The left operand IsBetaVersion runs first, so expired is already set when it
        // is appended.
        foreach (string version in new[] { "1.0.0.0", "1.0.BETA." + DateTime.Now.ToString("yy.MM.dd"), "1.0.BETA." + DateTime.Now.AddDays(-90).ToString("yy.MM.dd") })
            Job("IsBetaVersion " + version, () => ((IDalviMex)new cDalviMex(app, false, "PWSimExtender", version, "", "")).IsBetaVersion(out expired) + ", expired " + expired);

        // The result is the UI culture of this thread after the call, to compare with the host
        // Language "de" set above.
        Job("ChangeCurrentLanguage (host \"de\")", () => { lib.ChangeCurrentLanguage(); return Thread.CurrentThread.CurrentUICulture.Name; });
        Job("GetSWXBackgroundColor", () => lib.GetSWXBackgroundColor());

        // Run once before any add-in object is registered under that key.
        Job("PWAddinManagerMarkReload (no add-in manager)", () => lib.PWAddinManagerMarkReload());
        dynamic manager = new ExpandoObject();
        // An ExpandoObject accepts any member set on it. If bReloadSplashScreen was never set,
        // reading it throws a binder exception, and Job prints that.
        app.AddInObjects["SolidWorks.Addin.DraveTra"] = manager;
        Job("PWAddinManagerMarkReload", () => lib.PWAddinManagerMarkReload() + ", bReloadSplashScreen " + manager.bReloadSplashScreen);

        string ini = Path.Combine(Path.GetTempPath(), "DalviMexExample.ini");
        // Two sections, one comment line, three entries; Main has no "Missing" key, so the second
        // lookup shows what an absent entry returns.
        File.WriteAllText(ini, "[Main]\n;name of the part\nName=Shaft\nDebug=false\n[Paths]\nData=/data\n");
        Job("LoadINIFile", () => lib.LoadINIFile(ini));
        Job("GetINISections", () => lib.GetINISections());
        Job("Main/Name, Main/Missing", () => "\"" + lib.GetINIFileEntryValue("Main", "Name") + "\", \"" + lib.GetINIFileEntryValue("Main", "Missing") + "\"");

        string regIni = Path.Combine(Path.GetTempPath(), "DalviMexExample-registry.ini");
        // File.Exists is printed next to the return value so the output shows whether a file was
        // written regardless of what the call reports.
        Job("CreateINIFileFromRegistryPath", () => lib.CreateINIFileFromRegistryPath(@"HKEY_CURRENT_USER\SOFTWARE\WellaLia", regIni) + ", INI written " + File.Exists(regIni));

        Job("UseFlexNet", () => lib.UseFlexNet(ref s) + " \"" + s + "\"");
        Job("CheckForLicenseSilent", () => lib.CheckForLicenseSilent(ref s) + " \"" + s + "\"");
        // The licence server stand-in on a free port of this machine, and the licence dialog's server setting pointed at it.
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        // Port 0 lets the system pick a free port; the listener is stopped right away so the
        // server process can bind that port.
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        Registry.CurrentUser.CreateSubKey(@"Software\PWLicenseManager\LicenseAdmin").SetValue("ServerIP", "127.0.0.1:" + port);
        // UseShellExecute must be false to redirect the child's output; the port is its only
        // argument.
        Process server = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseServer.exe") + "\" " + port) { UseShellExecute = false, RedirectStandardOutput = true });
        // Each output line is echoed with a prefix; null Data marks the end of the stream and is
        // skipped.
        server.OutputDataReceived += (o, e) => { if (e.Data != null) Console.WriteLine("  [licence server] " + e.Data); };
        server.BeginOutputReadLine();
        // The licence manager's dialogs on a thread of their own: when one fails to open, later dialogs of its thread do not open either.
        Thread thread = new Thread(() =>
        {
            // Both dialogs are closed unanswered, and using disposes each timer even if no dialog
            // opened.
            using (OnDialog(d => { })) Job("CheckForLicense", () => lib.CheckForLicense(ref s) + " \"" + s + "\"");
            using (OnDialog(d => { })) Job("ShowLicenseForm", () => lib.ShowLicenseForm(ref s) + " \"" + s + "\"");
        });
        // The apartment must be set before Start; Join keeps Main waiting until both licence jobs
        // are done.
        thread.SetApartmentState(ApartmentState.STA);
        thread.Start();
        thread.Join();
        Job("ReturnFloatingLicense", () => { lib.ReturnFloatingLicense(); return "done"; });
        // Killed after ReturnFloatingLicense, the last job that runs while it listens.
        server.Kill();
        // GetTempFileName creates an empty file, so the licence path written below exists.
        string licence = Path.GetTempFileName();
        Registry.LocalMachine.CreateSubKey(@"SOFTWARE\WellaLia").SetValue("use_flexnet", 1);
        Registry.LocalMachine.CreateSubKey(@"SOFTWARE\WellaLia").SetValue("license_file", licence);
        // A second library instance, made after use_flexnet and license_file are written.
        IDalviMex libSolidLine = new cDalviMex(app, false, "PWSimExtender", "1.0.0.0", "", "");
        Job("SolidLine UseFlexNet", () => libSolidLine.UseFlexNet(ref s) + " " + s);
        Job("SolidLine CheckForLicense", () => libSolidLine.CheckForLicense(ref s) + " \"" + s + "\"");
        // Line breaks become "|" so the text stays on one output line.
        Job("SolidLine ShowLicenseForm", () => libSolidLine.ShowLicenseForm(ref s) + " \"" + s.Replace("\n", "|") + "\"");
        Job("SolidLine ReturnFloatingLicense", () => { libSolidLine.ReturnFloatingLicense(); return "done"; });

        Job("FormIniDialog: Main/Name := Hub, saved", () =>
        {
            FormIniDialog form = new FormIniDialog(ini);
            form.Show();
            // DoEvents lets the shown form build the grid's items before they are searched.
            Application.DoEvents();
            PropertyGrid grid = (PropertyGrid)typeof(FormIniDialog).GetField("propertyGrid1", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form);
            GridItem root = grid.SelectedGridItem;
            while (root.Parent != null) root = root.Parent;
            // Climbs to the root item, then searches two levels down (categories, then their
            // properties) for the property named section and key joined by "|".
            GridItem name = root.GridItems.Cast<GridItem>().SelectMany(c => c.GridItems.Cast<GridItem>()).First(i => i.PropertyDescriptor.Name == "Main|Name");
            name.PropertyDescriptor.SetValue(grid.SelectedObject, "Hub");
            // Raises the grid's PropertyValueChanged event as a user edit would, with "Shaft" as
            // the old value.
            typeof(PropertyGrid).GetMethod("OnPropertyValueChanged", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(grid, new object[] { new PropertyValueChangedEventArgs(name, "Shaft") });
            ((Button)typeof(FormIniDialog).GetField("buttonSave", BindingFlags.Instance | BindingFlags.NonPublic).GetValue(form)).PerformClick();
            return File.ReadAllText(ini).Replace("\r", "").Replace("\n", "|");
        });

        Job("MessageForm (Yes/No, answered Yes)", () =>
        {
            // Finds the button named YesBtn among all nested controls; if none exists, indexing
            // the empty array throws and Job prints that. The printed result is the DialogResult.
            using (OnDialog(d => ((Button)d.Controls.Find("YesBtn", true)[0]).PerformClick()))
                return new MessageForm("Version", "Only versions 2018-2020 guaranteed.", true, false, MessageBoxButtons.YesNo).ShowDialog();
        });
        Job("FormTemplate with toolbar, closed by its close button", () =>
        {
            FormTemplate form = new FormTemplate();
            CustomFormToolbar toolbar = new CustomFormToolbar { UsedForm = form };
            form.Controls.Add(toolbar);
            form.Show();
            Application.DoEvents();
            // Control has no public click method, so the protected OnClick is invoked on the
            // toolbar's third child, which the job's label names as the close button.
            typeof(Control).GetMethod("OnClick", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(toolbar.Controls[2], new object[] { EventArgs.Empty });
            return "closed " + form.IsDisposed;
        });
        Job("CustomVerticalTabMenu: click \"Fatigue\"", () =>
        {
            Form form = new Form();
            TabControl tabs = new TabControl();
            tabs.TabPages.Add("Static");
            tabs.TabPages.Add("Fatigue");
            CustomVerticalTabMenu menu = new CustomVerticalTabMenu { UsedTabControl = tabs, Dock = DockStyle.Left };
            form.Controls.Add(tabs);
            form.Controls.Add(menu);
            form.Show();
            Application.DoEvents();
            // The menu's first child holds the buttons; Cast throws if it holds any other control
            // type.
            List<Button> buttons = menu.Controls[0].Controls.Cast<Button>().ToList();
            buttons[1].PerformClick();
            string selected = tabs.SelectedTab.Text;
            form.Close();
            return "buttons " + string.Join("/", buttons.Select(b => b.Text)) + ", selected tab " + selected;
        });
        Job("CustomImageButton: hover, leave", () =>
        {
            // Two separate bitmaps, so the reference comparisons below tell the hover image from
            // the normal one.
            CustomImageButton button = new CustomImageButton { ImageNormal = new System.Drawing.Bitmap(12, 12), ImageHover = new System.Drawing.Bitmap(12, 12) };
            MethodInfo raise = typeof(Control).GetMethod("OnMouseHover", BindingFlags.Instance | BindingFlags.NonPublic);
            raise.Invoke(button, new object[] { EventArgs.Empty });
            bool hover = button.Image == button.ImageHover;
            typeof(Control).GetMethod("OnMouseLeave", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(button, new object[] { EventArgs.Empty });
            return "hover image " + hover + ", normal image " + (button.Image == button.ImageNormal);
        });
        // Not wrapped in Job, so an exception here ends Main before the message count is printed.
        DrawingRun.Run();
        Console.WriteLine("Messages to the user: " + app.Messages.Count);
    }
}
