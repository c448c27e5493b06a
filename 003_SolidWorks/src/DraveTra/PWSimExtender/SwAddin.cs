using System.Reflection;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using SolidWorks.Interop.swpublished;
using SolidWorksTools.File;
using DraveTra.PWSimExtender.Kernel;

namespace DraveTra.PWSimExtender
{
    /// <summary>
    /// The add-in class the host loads: adds the FKM command (menu and toolbar) and the licence info
    /// entry of the help menu, and starts them.
    /// </summary>
    public class SwAddin : ISwAddin
    {
        public const int mainCmdGroupID = 5;
        public const int mainItemID1 = 0;
        public const string licenseMenuItem = "PWSimExtender Info/Lizenz...@Hilfe";

        public SldWorks SwApp;
        public BitmapHandler iBmp;
        public Assembly thisAssembly;
        public UserPMPage ppage;
        ICommandManager iCmdMgr;
        cPWFKM pwFKM;

        public bool ConnectToSW(object ThisSW, int Cookie)
        {
            SwApp = (SldWorks)ThisSW;
            SwApp.SetAddinCallbackInfo2(0, this, Cookie);
            thisAssembly = Assembly.GetAssembly(GetType());
            iBmp = new BitmapHandler();

            iCmdMgr = SwApp.GetCommandManager(Cookie);
            int cmdGroupErr = 0;
            ICommandGroup cmdGroup = iCmdMgr.CreateCommandGroup2(mainCmdGroupID, "PWSimExtender", "FKM-Nachweis", "", -1, true, ref cmdGroupErr);
            string icons = iBmp.CreateFileFromResourceBitmap("DraveTra.PWSimExtender.res.toolbar_20x20.bmp", thisAssembly);
            cmdGroup.LargeIconList = icons;
            cmdGroup.SmallIconList = icons;
            cmdGroup.LargeMainIcon = icons;
            cmdGroup.SmallMainIcon = icons;
            cmdGroup.AddCommandItem2("FKM-Nachweis", -1, "Rechnerischer Festigkeitsnachweis nach FKM-Richtlinie", "FKM-Nachweis", 0,
                                     "FKMCommand", "", mainItemID1, (int)(swCommandItemType_e.swMenuItem | swCommandItemType_e.swToolbarItem));
            cmdGroup.HasToolbar = true;
            cmdGroup.HasMenu = true;
            cmdGroup.Activate();

            SwApp.AddMenuItem5((int)swDocumentTypes_e.swDocPART, Cookie, licenseMenuItem, -1, "LicenseInfo", "", "PWSimExtender Info/Lizenz", "");
            return true;
        }

        public bool DisconnectFromSW()
        {
            iCmdMgr.RemoveCommandGroup(mainCmdGroupID);
            SwApp.RemoveMenu((int)swDocumentTypes_e.swDocPART, licenseMenuItem, "");
            return true;
        }

        /// <summary>
        /// FKM command: licence check, Simulation study, then the input page. The cPWFKM object is
        /// kept, so its licence state and the list of last calculations stay for the next command.
        /// </summary>
        public void FKMCommand()
        {
            if (pwFKM == null)
                pwFKM = new cPWFKM(SwApp, this);
            string sError;
            bool licensed = pwFKM.InitAndCheckValidLicense(out sError);
            if (!string.IsNullOrEmpty(sError))
                SwApp.SendMsgToUser(sError);
            // Without a licence the page's Show tells the user so and opens nothing.
            if (licensed && !pwFKM.InitCosmos())
                return;
            ppage = new UserPMPage(this, pwFKM);
            ppage.Show();
        }

        public void LicenseInfo()
        {
            if (pwFKM == null)
                pwFKM = new cPWFKM(SwApp, this);
            string err_msg = "";
            pwFKM.ShowInfoLicenseForm(ref err_msg);
            if (!string.IsNullOrEmpty(err_msg))
                SwApp.SendMsgToUser(err_msg);
        }
    }
}
