/*
 * Tests that the licence interface returned by Env.Lib refuses each licence call in two setups.
 * The first test starts LicenseServer.exe under mono on a free loopback port and points the
 * registry's server settings at it. It then runs the calls on the UI thread with every dialog
 * answered, and afterwards reads the server's output to check that an activate request reached it.
 * The second test switches the registry to a file licence and checks the error texts, first for an
 * existing empty file and then for a missing one.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using DalviMex.Interface;
using Microsoft.Win32;
using SolidWorks.Interop.sldworks;
using Xunit;

namespace DalviMex.Tests
{
    /// <summary>
    /// Every licence call is refused: by the licence manager (001) and its server stand-in, or by
    /// the SolidLine file licence when the registry switches to it.
    /// </summary>
    public class LicenceTests : IDisposable
    {
        /// <summary>
        /// xUnit creates a new instance for each test and disposes it afterwards, so the registry
        /// is cleared after each test as well as at each test's start.
        /// </summary>
        public void Dispose() { Env.ClearRegistry(); }

        [Fact]
        public void LicenceManager_RefusesEveryCall()
        {
            Env.ClearRegistry();
            Registry.LocalMachine.CreateSubKey(@"SOFTWARE\WellaLia").SetValue("hostname", "127.0.0.1");
            // Port 0 lets the OS choose a free port; the listener is stopped at once so that the
            // started server can bind that same port.
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            // The licence dialog's server setting, pointed at the stand-in.
            Registry.CurrentUser.CreateSubKey(@"Software\PWLicenseManager\LicenseAdmin").SetValue("ServerIP", "127.0.0.1:" + port);
            Process server = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LicenseServer.exe") + "\" " + port)
                                           { UseShellExecute = false, RedirectStandardOutput = true });
            // Blocks until the server writes its first line, so no licence call is made before the
            // server process is running.
            server.StandardOutput.ReadLine();
            try
            {
                Env.Ui(() =>
                {
                    // The empty handler closes nothing itself; the returned counter is read after
                    // the silent check and must still be 0.
                    Func<int> shown = Env.AnswerDialogs(dialog => { });
                    IDalviMex lib = Env.Lib(new SldWorks());
                    string file = "unset", err = "";

                    // With no file licence switched on, UseFlexNet returns false and overwrites
                    // "unset" with the empty string.
                    Assert.False(lib.UseFlexNet(ref file));
                    Assert.Equal("", file);
                    Assert.False(lib.CheckForLicenseSilent(ref err));
                    Assert.Equal(0, shown());
                    Assert.False(lib.CheckForLicense(ref err));
                    Assert.False(lib.ShowLicenseForm(ref err));
                    lib.ReturnFloatingLicense();
                });
            }
            finally
            {
                // Kept in finally so that a failing assertion leaves no server running;
                // DeleteValue with false does not throw if the value is already gone.
                server.Kill();
                Registry.CurrentUser.OpenSubKey(@"Software\PWLicenseManager\LicenseAdmin", true).DeleteValue("ServerIP", false);
            }
            // The rest of the server's output is read after the kill and must contain the activate
            // request for PWSimExtender.
            Assert.Contains("GET /license?action=activate&product=PWSimExtender", server.StandardOutput.ReadToEnd());
        }

        [Fact]
        public void SolidLineFileLicence_RefusesEveryCall()
        {
            Env.ClearRegistry();
            // GetTempFileName creates an empty file, so the licence path exists but holds no
            // licence.
            string licence = Path.GetTempFileName();
            RegistryKey key = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\WellaLia");
            key.SetValue("use_flexnet", 1);
            key.SetValue("license_file", licence);
            IDalviMex lib = Env.Lib(new SldWorks(), "1.0.2.0");
            string file = "", err = "";

            Assert.True(lib.UseFlexNet(ref file));
            Assert.Equal(licence, file);
            Assert.False(lib.CheckForLicenseSilent(ref err));
            Assert.Contains("licence refused", err);
            Assert.False(lib.ShowLicenseForm(ref err));
            // The form's error text is made of lines holding the product, the version passed to
            // Env.Lib, "Failed", and then the message.
            Assert.StartsWith("PWSimExtender\n1.0.2.0\nFailed\nNo licence for PWSimExtender 1.0", err);
            lib.ReturnFloatingLicense();

            // A missing file fails earlier, at Initialize, with its own error number instead of
            // the refusal message.
            key.SetValue("license_file", licence + ".missing");
            Assert.False(Env.Lib(new SldWorks()).CheckForLicense(ref err));
            Assert.Equal("Initialize for LicenseFile failed, error# 1", err);
        }
    }
}
