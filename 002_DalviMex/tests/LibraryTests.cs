/*
 * Checks the library's host-facing services through the interface the add-in uses. These are host
 * version and service-pack checks, data paths kept in the registry, beta expiry, UI language,
 * background colour, the add-in manager's reload flag, INI reading and the XML form of a config
 * entry. Tests that depend on the registry's contents start from Env.ClearRegistry, and Dispose
 * clears it again after each test. Tests that open dialogs run on Env's UI thread, with a watcher
 * answering the dialogs.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Dynamic;
using System.Globalization;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using DalviMex.Interface;
using Microsoft.Win32;
using SolidWorks.Interop.sldworks;
using Xunit;

namespace DalviMex.Tests
{
    public class LibraryTests : IDisposable
    {
        /// <summary>
        /// xUnit calls Dispose after every test in this class, so registry values written by one
        /// test are gone before the next.
        /// </summary>
        public void Dispose() { Env.ClearRegistry(); }

        [Fact]
        public void VersionChecks()
        {
            // A host reporting version 27.0.0 is read as year 2019, as GetSWXVersion confirms
            // below.
            SldWorks app = new SldWorks("27.0.0");
            IDalviMex lib = Env.Lib(app);
            object[] err;

            Assert.True(lib.IsValidSWXVersion(2018, 2020, out err, "PWSimExtender"));
            // 2019 lies above the range 2015 to 2018, so the check fails and the host receives one
            // message naming the product and the range.
            Assert.False(lib.IsValidSWXVersion(2015, 2018, out err, "PWSimExtender", false));
            Assert.Equal(new[] { "Only PWSimExtender versions 2015-2018 supported!" }, app.Messages);
            Assert.True(lib.IsSWXVersion(2019));
            Assert.Equal(2019, lib.GetSWXVersion());
        }

        [Theory]
        [InlineData(2019, 2019, true, "")]
        [InlineData(2022, 2024, true, "Product version not tested: PWSimExtender")]
        [InlineData(2023, 2025, false, "Product version not allowed")]
        [InlineData(2016, 2018, false, "Product version not allowed")]
        public void VersionBounds_WarnUpToThreeYearsBelowMin_RefuseAboveMax(int min, int max, bool valid, string title)
        {
            object[] err;
            // The host is at 2019. A range containing it passes with an empty title. A minimum up
            // to three years above 2019 still passes, but with a warning title. A minimum four
            // years above, or a maximum below 2019, is refused.
            Assert.Equal(valid, Env.Lib(new SldWorks("27.0.0")).IsValidSWXVersion(min, max, out err, "PWSimExtender"));
            Assert.Equal(title, err[0]);
        }

        [Fact]
        public void VersionWarning_ConfirmedWithDoNotShowAgain_IsNotShownAgain()
        {
            Env.ClearRegistry();
            // The product's user key exists before the check, and the choice is stored under it as
            // VersionCheck.
            Registry.CurrentUser.CreateSubKey(@"SOFTWARE\WellaLia\PWSimExtender").Close();
            Env.Ui(() =>
            {
                Func<int> shown = Env.AnswerDialogs(dialog =>
                {
                    // The watcher ticks the dialog's check box and confirms with OK.
                    Env.Find<CheckBox>(dialog).Checked = true;
                    Env.Find<Button>(dialog, b => b.DialogResult == DialogResult.OK).PerformClick();
                });
                IDalviMex lib = Env.Lib(new SldWorks("27.0.0"));
                object[] err;
                Assert.True(lib.IsValidSWXVersion(2020, 2022, out err, "PWSimExtender", false));
                // The second check passes without a dialog, as the count of one shows.
                Assert.True(lib.IsValidSWXVersion(2020, 2022, out err, "PWSimExtender", false));
                Assert.Equal(1, shown());
            });
            // The stored value is the integer 1.
            Assert.Equal(1, Registry.CurrentUser.OpenSubKey(@"SOFTWARE\WellaLia\PWSimExtender").GetValue("VersionCheck"));
        }

        [Fact]
        public void DataPaths()
        {
            Env.ClearRegistry();
            IDalviMex lib = Env.Lib(new SldWorks());
            foreach (string root in new[] { @"SOFTWARE\WellaLia", @"SOFTWARE\SolidLine" })
            {
                // Both roots are created under the machine and user hives before any path is set.
                Registry.LocalMachine.CreateSubKey(root).Close();
                Registry.CurrentUser.CreateSubKey(root).Close();
            }
            string path;

            Assert.True(lib.SetDataPath("DalviMexTests", "/data/wl"));
            Assert.True(lib.GetDataPath("DalviMexTests", out path));
            // A stored path comes back with a backslash appended.
            Assert.Equal("/data/wl\\", path);
            // The second pair keeps its own value: reading it back gives the second path, not the
            // first.
            Assert.True(lib.SetDataPath2("DalviMexTests", "/data/sl"));
            Assert.True(lib.GetDataPath2("DalviMexTests", out path));
            Assert.Equal("/data/sl\\", path);
        }

        [Fact]
        public void DataPath_Fallbacks()
        {
            Env.ClearRegistry();
            IDalviMex lib = Env.Lib(new SldWorks());
            string path;

            // With no keys, the lookup fails but still returns a default: the common application
            // data folder plus the registry path and product name, ending in a backslash.
            Assert.False(lib.GetDataPath("PWSimExtender", out path));
            Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + @"\SOFTWARE\WellaLia\PWSimExtender\", path);

            RegistryKey hklm = Registry.LocalMachine.CreateSubKey(@"SOFTWARE\WellaLia");
            hklm.SetValue("DataPath", "/shared");
            Assert.True(lib.GetDataPath("PWSimExtender", out path));
            // A machine-wide DataPath gives that path joined with the product name.
            Assert.Equal(Path.Combine("/shared", "PWSimExtender") + "\\", path);

            RegistryKey hkcu = Registry.CurrentUser.CreateSubKey(@"SOFTWARE\WellaLia");
            Assert.True(lib.GetDataPath("PWSimExtender", out path));
            // An empty user key changes nothing.
            Assert.Equal(Path.Combine("/shared", "PWSimExtender") + "\\", path);

            hkcu.SetValue("PWSimExtender", "/user");
            Assert.True(lib.GetDataPath("PWSimExtender", out path));
            // A user value named after the product overrides DataPath.
            Assert.Equal("/user\\", path);

            hklm.SetValue("PWSimExtender", "/machine");
            Assert.True(lib.GetDataPath("PWSimExtender", out path));
            // A machine value of that name overrides the user's.
            Assert.Equal("/machine\\", path);

            // A machine-wide value is never shadowed: the user's is refused (with a message box).
            Env.Ui(() =>
            {
                Func<int> shown = Env.AnswerDialogs(dialog => { });
                // The refused set opens exactly one dialog, which the watcher closes without
                // acting on it.
                Assert.False(lib.SetDataPath("PWSimExtender", "/other"));
                Assert.Equal(1, shown());
            });
            // The user value is left as it was.
            Assert.Equal("/user", hkcu.GetValue("PWSimExtender"));
        }

        [Fact]
        public void ServicePackAndVersionYear()
        {
            IDalviMex lib = Env.Lib(new SldWorks());

            // Both service-pack methods agree on every pair. The second argument is a year and a
            // day number separated by a slash.
            Assert.Equal("2", lib.GetServicePack(4500, "2010/100"));
            Assert.Equal("2", lib.GetServicePack2(4500, "2010/100"));
            Assert.Equal("2", lib.GetServicePack(12000, "2019/200"));
            Assert.Equal("2", lib.GetServicePack2(12000, "2019/200"));
            // A 2017 date code with major 12000 gives "restricted" in place of a number.
            Assert.Equal("restricted", lib.GetServicePack(12000, "2017/100"));
            Assert.Equal("restricted", lib.GetServicePack2(12000, "2017/100"));
            Assert.Equal("2010", lib.GetVersionYear(4500));
            Assert.Equal("2019", lib.GetVersionYear(12000));
        }

        [Theory]
        [InlineData(12000, "2019/56", "Not supported !")]
        [InlineData(12000, "2019/57", "1")]
        [InlineData(12000, "2019/114", "1")]
        [InlineData(12000, "2019/304", "4")]
        [InlineData(12999, "2018/359", "0")]
        [InlineData(13000, "2019/357", "0")]
        [InlineData(20000, "2021/255", "Not supported !")]
        public void ServicePackTable_DayRangesAndMajorRanges(int major, string dateCode, string servicePack)
        {
            // For major 12000 in 2019, day 56 is unsupported, days 57 and 114 give 1, and day 304
            // gives 4. Majors 12999 and 13000 give 0 for the codes shown, and 20000 is
            // unsupported.
            Assert.Equal(servicePack, DraveTra.GetServicePack2(major, dateCode));
        }

        [Theory]
        [InlineData(1499, "saopPoint")]
        [InlineData(1500, "2000")]
        [InlineData(4999, "2011")]
        [InlineData(5000, "2012")]
        [InlineData(14999, "2021")]
        public void VersionYear_RangeEdges(int major, string year)
        {
            // The year steps at major 1500, which gives 2000, and at 5000, which gives 2012 after
            // 2011 at 4999. Below 1500 the method returns the string shown.
            Assert.Equal(year, DraveTra.GetVersionYear(major));
        }

        [Fact]
        public void BetaExpiry()
        {
            bool expired;
            // The beta date follows "BETA" in the version as yy.MM.dd. A date 61 days back is
            // expired and one 60 days back is not, so the limit lies between them.
            string date = DateTime.Now.AddDays(-61).ToString("yy.MM.dd", CultureInfo.InvariantCulture);
            Assert.True(Env.Lib(new SldWorks(), "1.0.BETA." + date).IsBetaVersion(out expired));
            Assert.True(expired);

            date = DateTime.Now.AddDays(-60).ToString("yy.MM.dd", CultureInfo.InvariantCulture);
            Assert.True(Env.Lib(new SldWorks(), "1.0.BETA." + date).IsBetaVersion(out expired));
            Assert.False(expired);

            // A version without BETA is not a beta, and the call reports false.
            Assert.False(Env.Lib(new SldWorks(), "1.0.0.0").IsBetaVersion(out expired));
        }

        [Fact]
        public void LanguageSwitch()
        {
            Env.Ui(() =>
            {
                SldWorks app = new SldWorks { Language = "en" };
                IDalviMex lib = Env.Lib(app);
                // The call sets the UI culture of the calling thread, here Env.Ui's own thread, so
                // other threads keep theirs.
                lib.ChangeCurrentLanguage();
                Assert.Equal("en-US", Thread.CurrentThread.CurrentUICulture.Name);
                app.Language = "fr";
                lib.ChangeCurrentLanguage();
                // A French host gives German, not French.
                Assert.Equal("de-DE", Thread.CurrentThread.CurrentUICulture.Name);
            });
        }

        [Fact]
        public void BackgroundColor()
        {
            // Host versions 15 and 27 yield different fixed colours.
            Assert.Equal(Color.FromArgb(255, 227, 230, 234), Env.Lib(new SldWorks("15.0.0")).GetSWXBackgroundColor());
            Assert.Equal(Color.FromArgb(255, 247, 247, 247), Env.Lib(new SldWorks("27.0.0")).GetSWXBackgroundColor());
        }

        [Fact]
        public void ReloadMark()
        {
            SldWorks app = new SldWorks();
            IDalviMex lib = Env.Lib(app);
            // Without an add-in object under that name, the mark fails.
            Assert.False(lib.PWAddinManagerMarkReload());

            app.AddInObjects["SolidWorks.Addin.DraveTra"] = new object();
            // An object lacking the flag also fails, and the call does not throw.
            Assert.False(lib.PWAddinManagerMarkReload());

            dynamic manager = new ExpandoObject();
            app.AddInObjects["SolidWorks.Addin.DraveTra"] = manager;
            // A dynamic object gets bReloadSplashScreen set to true, and the call reports success.
            Assert.True(lib.PWAddinManagerMarkReload());
            Assert.True(manager.bReloadSplashScreen);
        }

        [Fact]
        public void IniFile()
        {
            string file = Path.GetTempFileName();
            File.WriteAllText(file, "[Main]\nName=Shaft\nDebug=false\n[Paths]\nData=/data\n");
            IDalviMex lib = Env.Lib(new SldWorks());

            Assert.True(lib.LoadINIFile(file));
            // Sections come back in file order.
            Assert.Equal(new object[] { "Main", "Paths" }, lib.GetINISections().ToArray());
            Assert.Equal("Shaft", lib.GetINIFileEntryValue("Main", "Name"));
            // A missing key or missing section yields an empty string, not null.
            Assert.Equal("", lib.GetINIFileEntryValue("Main", "Missing"));
            Assert.Equal("", lib.GetINIFileEntryValue("Missing", "Name"));

            Assert.False(lib.LoadINIFile(file + ".missing"));
            Assert.Empty(lib.GetINISections());
            // A failed load keeps nothing from the earlier file: there are no sections and values
            // read back empty.
            Assert.Equal("", lib.GetINIFileEntryValue("Main", "Name"));
        }

        /// <summary>
        /// The registry is exported with reg.exe, which does not exist here: no INI file is
        /// written, and the call still reports true (as it does for any exit code).
        /// </summary>
        [Fact]
        public void RegistryPathToIni_WithoutRegExe_WritesNothing()
        {
            // A fresh random name ensures that no earlier file is there to be found.
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".ini");
            Assert.True(Env.Lib(new SldWorks()).CreateINIFileFromRegistryPath(@"HKEY_CURRENT_USER\SOFTWARE\WellaLia", file));
            Assert.False(File.Exists(file));
        }

        [Fact]
        public void ConfigEntry_SavedAsXml_ReadsBackTheSame()
        {
            ConfigModel.ConfigEntry entry = new ConfigModel.ConfigEntry { RawKey = @"HKEY_CURRENT_USER\SOFTWARE\WellaLia", KeyPrefix = "HKEY_CURRENT_USER",
                                                                          StrippedKey = @"SOFTWARE\WellaLia", Section = "DataPath", ValueKind = "string", Value = "/data" };
            System.Xml.Serialization.XmlSerializer xml = new System.Xml.Serialization.XmlSerializer(typeof(ConfigModel.ConfigEntry));
            StringWriter text = new StringWriter();
            xml.Serialize(text, entry);
            ConfigModel.ConfigEntry read = (ConfigModel.ConfigEntry)xml.Deserialize(new StringReader(text.ToString()));
            // All six properties survive XmlSerializer's round trip through a string.
            Assert.Equal(new[] { entry.RawKey, entry.KeyPrefix, entry.StrippedKey, entry.Section, entry.ValueKind, entry.Value },
                         new[] { read.RawKey, read.KeyPrefix, read.StrippedKey, read.Section, read.ValueKind, read.Value });
        }
    }
}
