/*
 * Tests SwAddin and cPWFKM against the Host helper, which builds a SldWorks object from a model
 * file and records menus, command groups, pages and messages. The tests cover registration and
 * removal of the command group and the help entry, and an FKM command that stops when the licence
 * server refuses. They also cover InitCosmos's messages for each missing piece of the simulation
 * setup, and the licence dialog opened from the help entry.
 */
using System.Collections.Generic;
using System.Linq;
using DraveTra.PWSimExtender.Kernel;
using Microsoft.Win32;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using Xunit;

namespace DraveTra.PWSimExtender.Tests
{
    public class AddinTests
    {
        [Fact]
        public void Connect_AddsCommandGroupToolbarAndHelpEntry_DisconnectRemovesThem()
        {
            SldWorks swApp = Host.App("cube.txt");
            SwAddin addin = Host.Connect(swApp);

            CommandGroup group = swApp.CommandManagers[Host.Cookie].Groups.Single();
            Assert.True(group.HasMenu && group.HasToolbar && group.Active);
            // Each item is compared as a pair of its name and callback name.
            Assert.Equal(("FKM-Nachweis", "FKMCommand"), group.Items.Single());
            Assert.Equal("LicenseInfo", swApp.MenuItems.Single().Callback);

            addin.DisconnectFromSW();
            Assert.Empty(swApp.CommandManagers[Host.Cookie].Groups);
            Assert.Empty(swApp.MenuItems);
        }

        [Fact]
        public void FKMCommand_LicenceRefusedByServer_EndsBeforeThePage()
        {
            string server;
            using (System.Diagnostics.Process process = Host.LicenseServer(out server))
            {
                // Points the licence manager at the address returned by Host.LicenseServer.
                Registry.SetValue(@"HKEY_CURRENT_USER\Software\PWLicenseManager\LicenseAdmin", "ServerIP", server);
                SldWorks swApp = Host.App("cube.txt");
                Host.Connect(swApp);

                // Host.Ui returns the names of what appeared on the UI while the command ran.
                List<string> seen = Host.Ui(() => Assert.True(swApp.RunCommand("FKM-Nachweis")));
                process.Kill();

                Assert.Contains(seen, LicenceDialog);
                // The page is still created after a refused licence, but its Show must open
                // nothing.
                Assert.DoesNotContain(swApp.Pages, p => p.Visible);
                Assert.StartsWith("Die Lizenz für das Produkt 'PWSimExtender' ist nicht aktiviert.", swApp.Messages.Single());
            }
        }

        [Fact]
        public void BehindTheGate_ModelWithoutResults_AsksToRunTheStudyFirst()
        {
            SldWorks swApp = Host.App("cube_unsolved.txt");
            // Built directly, without FKMCommand, so InitCosmos runs although no licence was
            // checked.
            cPWFKM pwFKM = new cPWFKM(swApp, Host.Connect(swApp));
            Assert.False(pwFKM.IsLicensed);

            // The queued No answers the host's message box, and InitCosmos must then return false.
            swApp.Answers.Enqueue((int)swMessageBoxResult_e.swMbHitNo);
            Assert.False(pwFKM.InitCosmos());
            Assert.StartsWith("Es konnte kein Ergebnis der Studie Statisch_1 gefunden werden.", swApp.Messages.Single());
        }

        [Theory]
        [InlineData(false, "cube.txt", "Die SOLIDWORKS Simulation (2019) Zusatzanwendung ist nicht aktiv.")]
        [InlineData(true, null, "Bitte öffnen Sie zunächst ein Dokument um eine Berechnung durchzuführen.")]
        [InlineData(true, "part P\nmaterial M\n", "Es konnte keine aktive Studie gefunden werden.")]
        [InlineData(true, "part P\nstudy S\nmaterial M\n", "Es wurde kein Netz erzeugt.")]
        public void InitCosmos_SimulationPartMissing_TellsTheUser(bool simulation, string model, string message)
        {
            // Each row takes away one piece: the Simulation add-in, the document (null model), the
            // study, or the mesh. Each expects exactly one message.
            SldWorks swApp = Host.App(model, simulation);
            cPWFKM pwFKM = new cPWFKM(swApp, Host.Connect(swApp));

            Assert.False(pwFKM.InitCosmos());
            Assert.Equal(message, swApp.Messages.Single());
        }

        [Fact]
        public void LicenseInfo_OpensTheLicenceDialog()
        {
            SldWorks swApp = Host.App("cube.txt");
            Host.Connect(swApp);

            Assert.Contains(Host.Ui(() => Assert.True(swApp.RunCommand("LicenseInfo"))), LicenceDialog);
        }

        /// <summary>
        /// The licence dialog was shown, or its control stopped while loading (at the first hidden
        /// string: LocalizedText has no table, LicenseControl_Load throws the resource error).
        /// </summary>
        static bool LicenceDialog(string seen)
        {
            // Matches either the form's name or a text that names the load handler of the licence
            // control.
            return seen == "LicenseForm" || seen.Contains("LicenseControl.LicenseControl_Load");
        }
    }
}
