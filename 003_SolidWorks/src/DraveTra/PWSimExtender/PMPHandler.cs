/*
 * Handles the events of the FKM input page. OnClose acts only on OK and only when at least one of
 * group2 and group3 is checked. It sets the calculation mode, copies every input control into the
 * page's CFKMCalculation, collects the selected faces, hands the calculation to pwFKM and sets a
 * flag. AfterClose then runs pwFKM.Main once the page is gone. The page buttons export or import
 * input values or clear the list of last calculations, picking from that list loads an entry into
 * the page, and the checkbox handler enables or disables dependent inputs.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using SolidWorks.Interop.swpublished;
using DraveTra.PWSimExtender.Kernel;


namespace DraveTra.PWSimExtender
{
    /// <summary>
    /// Page events of UserPMPage: OK copies the inputs into the page's calculation and runs it on
    /// pwFKM after the page has closed.
    /// </summary>
    public class PMPHandler : IPropertyManagerPage2Handler9
    {
        /// <summary>
        /// Its ppage field is read on every event rather than stored here, because FKMCommand
        /// creates a new page each time.
        /// </summary>
        SwAddin userAddin;
        cPWFKM pwFKM;
        /// <summary>
        /// Set only by an OnClose that got through to the end, and cleared by AfterClose, so Main
        /// runs once per OK.
        /// </summary>
        bool bRunAfterClose = false;

        public PMPHandler(SwAddin addin, cPWFKM pwFKM)
        {
            userAddin = addin;
            this.pwFKM = pwFKM;
        }

        public void OnClose(int Reason)
        {
            // Cancel and every other close reason leave the calculation and pwFKM untouched.
            if (Reason != (int)swPropertyManagerPageCloseReasons_e.swPropertyManagerPageClose_Okay)
                return;
            UserPMPage page = userAddin.ppage;
            CFKMCalculation calc = page.calc;

            // Both groups checked gives BEIDE, only group2 gives STATISCH, and only group3 gives
            // ERMUEDUNG. With neither checked the method returns before copying, so the flag stays
            // false and AfterClose runs nothing.
            if (page.group2.Checked && page.group3.Checked)
                calc.CalcMode = CFKMCalculation.CalcMode_e.BEIDE;
            else if (page.group2.Checked)
                calc.CalcMode = CFKMCalculation.CalcMode_e.STATISCH;
            else if (page.group3.Checked)
                calc.CalcMode = CFKMCalculation.CalcMode_e.ERMUEDUNG;
            else
                return;

            //general input
            calc.generalInput.bGussteil = page.cb_Gussteil.Checked;
            calc.generalInput.bDuktil = page.cb_Duktil.Checked;
            calc.generalInput.bSurface = page.cb_Surface.Checked;
            calc.generalInput.bStahl = page.cb_Stahl.Checked;
            // Values are copied whether or not OnCheckboxCheck has disabled their controls.
            calc.generalInput.R_mN = page.tb_R_mN.Value;
            calc.generalInput.R_pN = page.tb_R_pN.Value;
            calc.generalInput.E = page.tb_E.Value;
            calc.generalInput.A = page.tb_A.Value;
            calc.generalInput.d_eff = page.tb_d_eff.Value;
            calc.generalInput.d_eff_n = page.tb_d_eff_n.Value;
            calc.generalInput.a_dm = page.tb_a_dm.Value;
            calc.generalInput.a_dp = page.tb_a_dp.Value;
            calc.generalInput.K_A = page.tb_K_A.Value;
            calc.generalInput.bPlastischerFleck = page.cb_plastischerFleck.Checked;
            calc.generalInput.K_p = page.tb_K_p.Value;
            calc.generalInput.Epsilon_0 = page.tb_Epsilon_0.Value;
            calc.generalInput.j_S = page.tb_j_S.Value;
            calc.generalInput.q = page.tb_q.Value;
            calc.generalInput.bUseTemperature = page.cb_useTemperature.Checked;
            calc.generalInput.T = page.tb_T.Value;
            calc.generalInput.t = page.tb_t.Value;

            //statischer Festigkeitsnachweis
            calc.auslastungStatischInput.f_Sigma1 = page.tb_f_Sigma1.Value;
            calc.auslastungStatischInput.K_NL1 = page.tb_K_NL1.Value;
            calc.auslastungStatischInput.f_Sigma2 = page.tb_f_Sigma2.Value;
            calc.auslastungStatischInput.K_NL2 = page.tb_K_NL2.Value;
            calc.auslastungStatischInput.f_Sigma3 = page.tb_f_Sigma3.Value;
            calc.auslastungStatischInput.K_NL3 = page.tb_K_NL3.Value;
            calc.auslastungStatischInput.j_m = page.tb_j_m.Value;
            calc.auslastungStatischInput.j_mt = page.tb_J_mt.Value;
            calc.auslastungStatischInput.j_p = page.tb_J_p.Value;
            calc.auslastungStatischInput.j_pt = page.tb_j_pt.Value;
            // CurrentSelection is the index of the chosen combo entry, stored as a number rather
            // than as text.
            calc.auslastungStatischInput.iWerkstoff_KTmp = page.cmb_werkstoff_KTmp.CurrentSelection;
            calc.auslastungStatischInput.K_Tm = page.tb_K_Tm.Value;
            calc.auslastungStatischInput.K_Tp = page.tb_K_Tp.Value;
            calc.auslastungStatischInput.K_Ttm = page.tb_K_Ttm.Value;
            calc.auslastungStatischInput.K_Ttp = page.tb_K_Ttp.Value;
            calc.auslastungStatischInput.C_m = page.tb_C_m.Value;
            calc.auslastungStatischInput.C_p = page.tb_C_p.Value;
            calc.auslastungStatischInput.a_Tm = page.tb_a_Tm.Value;
            calc.auslastungStatischInput.a_Ttm = page.tb_a_Ttm.Value;
            calc.auslastungStatischInput.a_Ttp = page.tb_a_Ttp.Value;
            calc.auslastungStatischInput.b_Ttm = page.tb_b_Ttm.Value;
            calc.auslastungStatischInput.b_Ttp = page.tb_b_Ttp.Value;
            calc.auslastungStatischInput.c_Ttm = page.tb_c_Ttm.Value;
            calc.auslastungStatischInput.c_Ttp = page.tb_c_Ttp.Value;

            //Ermüdungsfestigkeitsnachweis
            calc.auslastungInput.dDelta_S = page.tb_Delta_S.Value;
            // Both selections are stored as combo indexes, like the material index above.
            calc.auslastungInput.iFestigkeit = page.cmb_festigkeit.CurrentSelection;
            calc.auslastungInput.iUeberlastfall = page.cmb_Ueberlastfall.CurrentSelection;
            calc.auslastungInput.f_wSigma = page.tb_f_wSigma.Value;
            calc.auslastungInput.j_F = page.tb_j_F.Value;
            calc.auslastungInput.j_G = page.tb_j_G.Value;
            calc.auslastungInput.K_f = page.tb_K_f.Value;
            calc.auslastungInput.K_V = page.tb_K_V.Value;
            calc.auslastungInput.K_S = page.tb_K_S.Value;
            calc.auslastungInput.K_NLE = page.tb_K_NLE.Value;
            calc.auslastungInput.a_M = page.tb_a_M.Value;
            calc.auslastungInput.b_M = page.tb_b_M.Value;
            calc.auslastungInput.R = page.tb_R.Value;
            calc.auslastungInput.N_quer = page.tb_N_quer.Value;
            calc.auslastungInput.a_G = page.tb_a_G.Value;
            calc.auslastungInput.b_G = page.tb_b_G.Value;
            calc.auslastungInput.a_RSigma = page.tb_a_RSigma.Value;
            calc.auslastungInput.R_mNMin = page.tb_mNMin.Value;
            calc.auslastungInput.R_z = page.tb_R_z.Value;
            calc.auslastungInput.iWerkstoff_K_TD = page.cmb_werkstoff_K_TD.CurrentSelection;
            calc.auslastungInput.a_TD = page.tb_a_TD.Value;

            // The faces picked in the selection box; none selected means the whole solid.
            calc.selectedFaces = new List<Face2>();
            // The selection comes from pwFKM's model, not from the page, and is read after the
            // page has closed on OK.
            SelectionMgr selMgr = (SelectionMgr)pwFKM.SwModel.SelectionManager;
            // Mark -1 counts selections of any mark; SolidWorks selection indexes start at 1,
            // which is why the loop runs from 1 to count.
            int count = selMgr.GetSelectedObjectCount2(-1);
            for (int i = 1; i <= count; i++)
            {
                // Edges, vertices and other non-face selections give null under "as" and are
                // skipped.
                Face2 face = selMgr.GetSelectedObject6(i, -1) as Face2;
                if (face != null)
                    calc.selectedFaces.Add(face);
            }

            // pwFKM now shares the page's own calculation object rather than a separate one.
            pwFKM.cFKMCalc = calc;
            pwFKM.bInitialized = true;
            // Main is not called here; it waits for AfterClose, which the host calls once the page
            // has closed.
            bRunAfterClose = true;
        }

        public void AfterClose()
        {
            if (!bRunAfterClose)
                return;
            // Cleared before Main, so a repeated AfterClose, or one after Main throws, does not
            // run the calculation again.
            bRunAfterClose = false;
            pwFKM.Main();
        }

        public void OnButtonPress(int Id)
        {
            UserPMPage page = userAddin.ppage;
            switch (Id)
            {
                case UserPMPage.btn_exportInput_ID:
                    // Exports only once an OK has set pwFKM.cFKMCalc; before that the button does
                    // nothing. The message shows SerializeToFile's return value.
                    if (pwFKM.cFKMCalc != null)
                        pwFKM.SwApp.SendMsgToUser("Eingabewerte exportiert: " + pwFKM.cFKMCalc.SerializeToFile());
                    break;
                case UserPMPage.btn_importInput_ID:
                    OpenFileDialog dlg = new OpenFileDialog();
                    dlg.Filter = "Eingabewerte (*.xml)|*.xml";
                    string sDatafolder = "";
                    // The folder from DraveTraLib is only the dialog's starting folder; the user
                    // can still browse elsewhere.
                    pwFKM.DraveTraLib.GetDataPath2("PWSimExtender", out sDatafolder);
                    dlg.InitialDirectory = sDatafolder;
                    if (dlg.ShowDialog() == DialogResult.OK)
                    {
                        try
                        {
                            // Loads into page.calc, the page's own calculation, not into
                            // pwFKM.cFKMCalc.
                            page.calc.LoadFromFile(dlg.FileName);
                        }
                        catch (Exception ex)
                        {
                            // A failed load is shown to the user as a message instead of being
                            // thrown into the host.
                            pwFKM.SwApp.SendMsgToUser(ex.Message);
                        }
                    }
                    break;
                case UserPMPage.btn_clearLastCalculations_ID:
                    // The list and the combo are cleared together so their indexes stay aligned,
                    // which the range check in OnComboboxSelectionChanged depends on.
                    pwFKM.arrLastCalculations.Clear();
                    page.cmb_lastCalculations.Clear();
                    break;
            }
        }

        public void OnComboboxSelectionChanged(int Id, int Item)
        {
            // Indexes outside the list, such as -1, are ignored. Entries are cast to
            // CFKMCalculation, so the list must hold only that type.
            if (Id == UserPMPage.cmb_lastCalculations_ID && Item >= 0 && Item < pwFKM.arrLastCalculations.Count)
                userAddin.ppage.LoadSettings((CFKMCalculation)pwFKM.arrLastCalculations[Item], userAddin.ppage.calc);
        }

        /// <summary>
        /// Enables and disables the inputs that depend on a checkbox, by the same rules as Show and
        /// LoadSettings.
        /// </summary>
        public void OnCheckboxCheck(int Id, bool Checked)
        {
            UserPMPage page = userAddin.ppage;
            switch (Id)
            {
                // K_p can be edited only while the box is unchecked.
                case UserPMPage.cb_plastischerFleck_ID:
                    ((IPropertyManagerPageControl)page.tb_K_p).Enabled = !Checked;
                    break;
                case UserPMPage.cb_Stahl_ID:
                    ((IPropertyManagerPageControl)page.tb_Epsilon_0).Enabled = !Checked && page.tb_A.Value >= 0.06;
                    break;
                // While the box is checked, both R_mNMin and R_z are disabled.
                case UserPMPage.cb_Surface_ID:
                    ((IPropertyManagerPageControl)page.tb_mNMin).Enabled = !Checked;
                    ((IPropertyManagerPageControl)page.tb_R_z).Enabled = !Checked;
                    break;
                case UserPMPage.cb_Gussteil_ID:
                    // The eight listed inputs follow the box directly: enabled when it is checked,
                    // disabled when it is not.
                    foreach (object cntrl in new object[] { page.tb_j_G, page.tb_K_NLE, page.tb_f_Sigma1, page.tb_f_Sigma2, page.tb_f_Sigma3,
                                                            page.tb_K_NL1, page.tb_K_NL2, page.tb_K_NL3 })
                        ((IPropertyManagerPageControl)cntrl).Enabled = Checked;
                    break;
                case UserPMPage.cb_useTemperature_ID:
                    // All eighteen temperature-related controls, the two material combos among
                    // them, follow the box directly.
                    foreach (object cntrl in new object[] { page.tb_T, page.tb_t, page.cmb_werkstoff_KTmp, page.tb_K_Tm, page.tb_K_Tp, page.tb_K_Ttm, page.tb_K_Ttp,
                                                            page.tb_C_m, page.tb_C_p, page.tb_a_Tm, page.tb_a_Ttm, page.tb_a_Ttp, page.tb_b_Ttm, page.tb_b_Ttp,
                                                            page.tb_c_Ttm, page.tb_c_Ttp, page.cmb_werkstoff_K_TD, page.tb_a_TD })
                        ((IPropertyManagerPageControl)cntrl).Enabled = Checked;
                    break;
            }
        }
    }
}
