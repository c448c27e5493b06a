/*
 * Builds and runs a SolidWorks PropertyManager page that collects the inputs for a strength
 * assessment. It has a general tab, a static-check tab and a fatigue-check tab. The constructor
 * creates the page with a PMPHandler, then AddControls fills it; CreateControl pairs each label
 * with a range-limited number box and registers that box by ID. Show fills the result-history
 * combo box, starts a fresh CFKMCalculation and displays the page. It then either restores the
 * newest entry of the shared cPWFKM history through LoadSettings or writes default values.
 * AddControls must have run before Show or LoadSettings touches any control field, or those fields
 * are still null.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Reflection;

using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using SolidWorksTools;
using SolidWorksTools.File;
using DraveTra.PWSimExtender.Kernel;


namespace DraveTra.PWSimExtender
{
    /// <summary>
    /// Holds one page and its controls for as long as the object lives. Every Show call reuses
    /// these same controls, replaces calc and rewrites the values, so nothing is rebuilt between
    /// calls.
    /// </summary>
    public class UserPMPage
    {
        /// <summary>
        /// Stays null when SolidWorks returns no page, and Show tests it before touching any
        /// control. It can also be non-null with no controls added, because AddControls runs only
        /// when the creation status is Okay.
        /// </summary>
        public IPropertyManagerPage2 swPropertyPage;
        /// <summary>
        /// Receives the page's callbacks. It is built with the same addin and cPWFKM as this
        /// object, so both work on one shared calculation history and one current calculation.
        /// </summary>
        PMPHandler handler;
        /// <summary>
        /// Copied from userAddin.SwApp in the constructor and used to create the page and to send
        /// messages. It remains null when no addin was passed, and then no page exists.
        /// </summary>
        ISldWorks iSwApp;
        SwAddin userAddin;
        /// <summary>
        /// The calculation being prepared while the page is open. Show replaces it with a new
        /// CFKMCalculation on every call, and LoadSettings gives it the current material name and
        /// the face selection of the newest history entry.
        /// </summary>
        public CFKMCalculation calc;
        /// <summary>
        /// Shared add-in state read throughout: the license flag, the active study, material and
        /// model, the current calculation cFKMCalc, and arrLastCalculations, whose last element is
        /// handled as the newest result.
        /// </summary>
        cPWFKM pwFKM;

        #region "PMPage Controls Variables"

        public IPropertyManagerPageGroup group1;
        public IPropertyManagerPageGroup group2;
        public IPropertyManagerPageGroup group3;
        public IPropertyManagerPageGroup group4;

        public IPropertyManagerPageTab tab1;
        public IPropertyManagerPageTab tab2;
        public IPropertyManagerPageTab tab3;

        /// <summary>
        /// Added with visible-only options and no enabled flag. It displays the simulation material
        /// name that Show or LoadSettings writes into it and does not take typed input.
        /// </summary>
        public IPropertyManagerPageTextbox tb_Material;
        public IPropertyManagerPageCheckbox cb_Gussteil;
        public IPropertyManagerPageCheckbox cb_Duktil;
        public IPropertyManagerPageCheckbox cb_Surface;
        public IPropertyManagerPageCheckbox cb_Stahl;
        /// <summary>
        /// Number box fields like this one are assigned by CreateControl through ref parameters.
        /// Each stays null until AddControls has run.
        /// </summary>
        public IPropertyManagerPageNumberbox tb_Delta_S;
        public IPropertyManagerPageNumberbox tb_R_mN;
        public IPropertyManagerPageNumberbox tb_R_pN;
        public IPropertyManagerPageNumberbox tb_E;
        public IPropertyManagerPageNumberbox tb_d_eff;
        public IPropertyManagerPageNumberbox tb_d_eff_n;
        public IPropertyManagerPageNumberbox tb_a_dm;
        public IPropertyManagerPageNumberbox tb_a_dp;
        public IPropertyManagerPageNumberbox tb_K_A;
        public IPropertyManagerPageNumberbox tb_Epsilon_0;
        public IPropertyManagerPageNumberbox tb_A;
        public IPropertyManagerPageNumberbox tb_j_S;
        public IPropertyManagerPageNumberbox tb_K_p;
        /// <summary>
        /// Its checked state decides whether tb_K_p is enabled: K_p can be edited only while this
        /// box is clear.
        /// </summary>
        public IPropertyManagerPageCheckbox cb_plastischerFleck;
        /// <summary>
        /// Gates every temperature-related control, including the K_TD material combo and a_TD on
        /// the fatigue tab, not just the temperature and time boxes.
        /// </summary>
        public IPropertyManagerPageCheckbox cb_useTemperature;
        public IPropertyManagerPageNumberbox tb_T;
        public IPropertyManagerPageNumberbox tb_t;
        /// <summary>
        /// Starts disabled. Show enables it only when pwFKM.cFKMCalc is set, and nothing in this
        /// class disables it again.
        /// </summary>
        public IPropertyManagerPageBitmapButton btn_exportInput;
        public IPropertyManagerPageBitmapButton btn_importInput;
        /// <summary>
        /// Accepts faces only. LoadSettings rebuilds the model selection from the faces stored in
        /// the newest history entry.
        /// </summary>
        public IPropertyManagerPageSelectionbox sb_faces;
        public IPropertyManagerPageNumberbox tb_q;

        public IPropertyManagerPageLabel lb_Material;
        public IPropertyManagerPageLabel lb_Gussteil;
        public IPropertyManagerPageLabel lb_Duktil;
        public IPropertyManagerPageLabel lb_Surface;
        public IPropertyManagerPageLabel lb_Delta_S;
        public IPropertyManagerPageLabel lb_R_mN;
        public IPropertyManagerPageLabel lb_R_pN;
        public IPropertyManagerPageLabel lb_E;
        public IPropertyManagerPageLabel lb_d_eff;
        public IPropertyManagerPageLabel lb_d_eff_n;
        public IPropertyManagerPageLabel lb_a_dm;
        public IPropertyManagerPageLabel lb_a_dp;
        public IPropertyManagerPageLabel lb_K_A;
        public IPropertyManagerPageLabel lb_Epsilon_0;
        public IPropertyManagerPageLabel lb_A;
        public IPropertyManagerPageLabel lb_j_S;
        public IPropertyManagerPageLabel lb_K_p;
        public IPropertyManagerPageLabel lb_T;
        public IPropertyManagerPageLabel lb_t;
        public IPropertyManagerPageLabel lb_faces;
        public IPropertyManagerPageLabel lb_q;

        //Control IDs for Group 1
        public const int group1ID = 0;
        /// <summary>
        /// IDs identify each control in the page callbacks, so they must be unique across all
        /// groups and tabs. The ranges below are grouped by value only. Which group a control lands
        /// in is decided by the AddControl or CreateControl call, not by its ID.
        /// </summary>
        public const int cb_Gussteil_ID = 1;
        public const int cb_Duktil_ID = 2;
        public const int cb_Surface_ID = 3;
        public const int tb_R_mN_ID = 5;
        public const int tb_R_pN_ID = 6;
        public const int tb_E_ID = 7;
        public const int tb_K_A_ID = 8;
        public const int tb_Epsilon_0_ID = 10;
        public const int tb_A_ID = 11;
        public const int tb_Material_ID = 12;
        public const int tb_j_S_ID = 13;
        public const int tb_q_ID = 14;
        public const int tb_d_eff_ID = 15;
        public const int tb_d_eff_n_ID = 16;
        public const int tb_a_dm_ID = 17;
        public const int tb_a_dp_ID = 18;
        public const int cb_Stahl_ID = 19;
        public const int tb_K_p_ID = 60;
        public const int cb_plastischerFleck_ID = 61;
        public const int cb_useTemperature_ID = 62;
        public const int tb_T_ID = 63;
        public const int tb_t_ID = 64;
        public const int btn_exportInput_ID = 65;
        public const int btn_importInput_ID = 66;
        public const int sb_faces_ID = 67;
        public const int lb_Gussteil_ID = 20;
        public const int lb_Duktil_ID = 21;
        public const int lb_Surface_ID = 22;
        public const int lb_R_mN_ID = 24;
        public const int lb_R_pN_ID = 25;
        public const int lb_E_ID = 26;
        public const int lb_K_A_ID = 28;
        public const int lb_Epsilon_0_ID = 30;
        public const int lb_A_ID = 31;
        public const int lb_Material_ID = 32;
        public const int lb_j_S_ID = 33;
        public const int lb_q_ID = 34;
        public const int lb_d_eff_ID = 35;
        public const int lb_d_eff_n_ID = 36;
        public const int lb_a_dm_ID = 37;
        public const int lb_a_dp_ID = 38;
        public const int lb_K_p_ID = 39;
        public const int lb_T_ID = 40;
        public const int lb_t_ID = 41;
        public const int lb_faces_ID = 42;

        //Control IDs for Group 2
        public const int group2ID = 100;
        public const int tb_f_Sigma1_ID = 101;
        public const int tb_K_NL1_ID = 102;
        public const int tb_f_Sigma2_ID = 103;
        public const int tb_K_NL2_ID = 104;
        public const int tb_f_Sigma3_ID = 105;
        public const int tb_K_NL3_ID = 106;
        public const int tb_j_m_ID = 108;
        public const int tb_K_Tm_ID = 109;
        public const int tb_J_p_ID = 110;
        public const int tb_J_mt_ID = 111;
        public const int tb_j_pt_ID = 112;
        public const int tb_K_Tp_ID = 113;
        public const int tb_K_Ttm_ID = 114;
        public const int tb_K_Ttp_ID = 115;
        public const int cmb_werkstoff_KTmp_ID = 116;
        public const int tb_C_m_ID = 118;
        public const int tb_C_p_ID = 119;
        public const int tb_a_Tm_ID = 120;
        public const int tb_a_Ttm_ID = 121;
        public const int tb_a_Ttp_ID = 122;
        public const int tb_b_Ttm_ID = 123;
        public const int tb_b_Ttp_ID = 124;
        public const int tb_c_Ttm_ID = 125;
        public const int tb_c_Ttp_ID = 126;
        public const int lb_f_Sigma1_ID = 140;
        public const int lb_K_NL1_ID = 141;
        public const int lb_f_Sigma2_ID = 142;
        public const int lb_K_NL2_ID = 143;
        public const int lb_f_Sigma3_ID = 144;
        public const int lb_K_NL3_ID = 145;
        public const int lb_j_m_ID = 148;
        public const int lb_K_Tm_ID = 149;
        public const int lb_J_p_ID = 150;
        public const int lb_J_mt_ID = 151;
        public const int lb_j_pt_ID = 152;
        public const int lb_K_Tp_ID = 153;
        public const int lb_K_Ttm_ID = 154;
        public const int lb_K_Ttp_ID = 155;
        public const int lb_werkstoff_KTmp_ID = 156;
        public const int lb_C_m_ID = 158;
        public const int lb_C_p_ID = 159;
        public const int lb_a_Tm_ID = 160;
        public const int lb_a_Ttm_ID = 161;
        public const int lb_a_Ttp_ID = 162;
        public const int lb_b_Ttm_ID = 163;
        public const int lb_b_Ttp_ID = 164;
        public const int lb_c_Ttm_ID = 165;
        public const int lb_c_Ttp_ID = 166;


        //Control IDs for Group 3
        public const int group3ID = 200;
        public const int cmb_festigkeit_ID = 201;
        public const int cmb_Ueberlastfall_ID = 202;
        /// <summary>
        /// Delta_S uses the low IDs 4 and 23 from the first range, yet AddControls places its box
        /// and label in group3 on the fatigue tab.
        /// </summary>
        public const int tb_Delta_S_ID = 4;
        public const int tb_f_wSigma_ID = 203;
        public const int tb_j_F_ID = 204;
        public const int tb_j_G_ID = 205;
        public const int tb_K_TD_ID = 206;
        public const int tb_K_f_ID = 207;
        public const int tb_a_RSigma_ID = 208;
        public const int tb_mNMin_ID = 209;
        public const int tb_R_z_ID = 210;
        public const int tb_K_R_ID = 211;
        public const int tb_K_V_ID = 212;
        public const int tb_K_S_ID = 213;
        public const int tb_K_NLE_ID = 214;
        public const int tb_a_M_ID = 215;
        public const int tb_b_M_ID = 216;
        public const int tb_R_ID = 217;
        public const int tb_N_quer_ID = 219;
        public const int tb_a_G_ID = 221;
        public const int tb_b_G_ID = 222;
        public const int cmb_werkstoff_K_TD_ID = 223;
        public const int tb_a_TD_ID = 224;
        public const int lb_festigkeit_ID = 240;
        public const int lb_Ueberlastfall_ID = 241;
        public const int lb_Delta_S_ID = 23;
        public const int lb_f_wSigma_ID = 242;
        public const int lb_j_F_ID = 243;
        public const int lb_j_G_ID = 244;
        public const int lb_K_TD_ID = 245;
        public const int lb_K_f_ID = 246;
        public const int lb_a_RSigma_ID = 247;
        public const int lb_mNMin_ID = 248;
        public const int lb_R_z_ID = 249;
        public const int lb_K_R_ID = 250;
        public const int lb_K_V_ID = 251;
        public const int lb_K_S_ID = 252;
        public const int lb_K_NLE_ID = 253;
        public const int lb_a_M_ID = 254;
        public const int lb_b_M_ID = 255;
        public const int lb_R_ID = 256;
        public const int lb_N_quer_ID = 258;
        public const int lb_a_G_ID = 260;
        public const int lb_b_G_ID = 261;
        public const int lb_werkstoff_K_TD_ID = 262;
        public const int lb_a_TD_ID = 263;


        //Control IDs for Group 4
        public const int group4ID = 300;
        /// <summary>
        /// ID of the history combo in the Infos group. Its items are the BaseName values of
        /// arrLastCalculations in list order.
        /// </summary>
        public const int cmb_lastCalculations_ID = 301;
        public const int tb_coordsX_ID = 302;
        public const int tb_coordsY_ID = 303;
        public const int tb_coordsZ_ID = 304;
        public const int btn_clearLastCalculations_ID = 305;
        public const int lb_Ergebnis_ID = 340;
        public const int lb_coords_ID = 341;

        //Control IDs for Tabs
        public const int tab1ID = 400;
        /// <summary>
        /// Tab IDs share the page's ID space with the groups and controls.
        /// </summary>
        public const int tab2ID = 401;
        public const int tab3ID = 402;

        /// <summary>
        /// Item index equals the index in pwFKM.arrLastCalculations, because Show clears the combo
        /// and then adds the names in list order.
        /// </summary>
        public IPropertyManagerPageCombobox cmb_lastCalculations;
        public IPropertyManagerPageBitmapButton btn_clearLastCalculations;
        /// <summary>
        /// Empty at creation. LoadSettings writes the stored utilisation percentages and material
        /// name here, and the default branch of Show resets it to empty.
        /// </summary>
        public IPropertyManagerPageLabel lb_Ergebnis;
        public IPropertyManagerPageLabel lb_coords;


        //Statisch
        public IPropertyManagerPageNumberbox tb_f_Sigma1, tb_K_NL1;
        public IPropertyManagerPageNumberbox tb_f_Sigma2, tb_K_NL2;
        public IPropertyManagerPageNumberbox tb_f_Sigma3, tb_K_NL3;
        public IPropertyManagerPageNumberbox tb_j_m, tb_K_Tm, tb_J_p, tb_J_mt, tb_j_pt, tb_K_Tp, tb_K_Ttm, tb_K_Ttp;
        /// <summary>
        /// Its selected index is restored by LoadSettings from
        /// auslastungStatischInput.iWerkstoff_KTmp. The six item texts are added in AddControls.
        /// </summary>
        public IPropertyManagerPageCombobox cmb_werkstoff_KTmp;
        public IPropertyManagerPageNumberbox tb_C_m, tb_C_p, tb_a_Tm, tb_a_Ttm, tb_a_Ttp, tb_b_Ttm, tb_b_Ttp, tb_c_Ttm, tb_c_Ttp;

        public IPropertyManagerPageLabel lb_f_Sigma1, lb_K_NL1;
        public IPropertyManagerPageLabel lb_f_Sigma2, lb_K_NL2;
        public IPropertyManagerPageLabel lb_f_Sigma3, lb_K_NL3;
        public IPropertyManagerPageLabel lb_j_m, lb_K_Tm, lb_J_p, lb_J_mt, lb_j_pt, lb_K_Tp, lb_K_Ttm, lb_K_Ttp;
        public IPropertyManagerPageLabel lb_werkstoff_KTmp;
        public IPropertyManagerPageLabel lb_C_m, lb_C_p, lb_a_Tm, lb_a_Ttm, lb_a_Ttp, lb_b_Ttm, lb_b_Ttp, lb_c_Ttm, lb_c_Ttp;


        //Ermüdung
        public IPropertyManagerPageCombobox cmb_festigkeit;
        /// <summary>
        /// Offers the four overload cases F1 to F4. The stored iUeberlastfall is used directly as
        /// the item index.
        /// </summary>
        public IPropertyManagerPageCombobox cmb_Ueberlastfall;
        public IPropertyManagerPageNumberbox tb_f_wSigma;
        public IPropertyManagerPageNumberbox tb_j_F;
        public IPropertyManagerPageNumberbox tb_j_G;
        public IPropertyManagerPageNumberbox tb_K_f;
        public IPropertyManagerPageNumberbox tb_a_RSigma;
        public IPropertyManagerPageNumberbox tb_mNMin;
        public IPropertyManagerPageNumberbox tb_R_z;
        public IPropertyManagerPageNumberbox tb_K_V;
        public IPropertyManagerPageNumberbox tb_K_S;
        public IPropertyManagerPageNumberbox tb_K_NLE;
        public IPropertyManagerPageNumberbox tb_a_M;
        public IPropertyManagerPageNumberbox tb_b_M;
        public IPropertyManagerPageNumberbox tb_R;
        public IPropertyManagerPageNumberbox tb_N_quer;
        public IPropertyManagerPageNumberbox tb_a_G;
        public IPropertyManagerPageNumberbox tb_b_G;
        /// <summary>
        /// Five-item material list on the fatigue tab. Like the static-tab temperature inputs, it
        /// is enabled only together with the temperature check box.
        /// </summary>
        public IPropertyManagerPageCombobox cmb_werkstoff_K_TD;
        public IPropertyManagerPageNumberbox tb_a_TD;

        public IPropertyManagerPageLabel lb_festigkeit;
        public IPropertyManagerPageLabel lb_Ueberlastfall;
        public IPropertyManagerPageLabel lb_f_wSigma;
        public IPropertyManagerPageLabel lb_j_F;
        public IPropertyManagerPageLabel lb_j_G;
        public IPropertyManagerPageLabel lb_K_f;
        public IPropertyManagerPageLabel lb_a_RSigma;
        public IPropertyManagerPageLabel lb_mNMin;
        public IPropertyManagerPageLabel lb_R_z;
        public IPropertyManagerPageLabel lb_K_V;
        public IPropertyManagerPageLabel lb_K_S;
        public IPropertyManagerPageLabel lb_K_NLE;
        public IPropertyManagerPageLabel lb_a_M;
        public IPropertyManagerPageLabel lb_b_M;
        public IPropertyManagerPageLabel lb_R;
        public IPropertyManagerPageLabel lb_N_quer;
        public IPropertyManagerPageLabel lb_a_G;
        public IPropertyManagerPageLabel lb_b_G;
        public IPropertyManagerPageLabel lb_werkstoff_K_TD;
        public IPropertyManagerPageLabel lb_a_TD;

        #endregion

        /// <summary>
        /// Maps each number box ID to its control. Only CreateControl adds entries, so check boxes,
        /// combo boxes, the material text box, buttons and the face selection box are not in it. If
        /// an ID is registered twice, the first control stays.
        /// </summary>
        public Dictionary<int, IPropertyManagerPageNumberbox> dictTextboxCntrls = new Dictionary<int, IPropertyManagerPageNumberbox>();

        /// <summary>
        /// Builds the page immediately when an addin is given. With a null addin it only shows a
        /// message box and leaves iSwApp and swPropertyPage null, so a later Show can at most send
        /// the license message.
        /// </summary>
        public UserPMPage(SwAddin addin, cPWFKM pwFKM)
        {
            userAddin = addin;
            this.pwFKM = pwFKM;
            if (userAddin != null)
            {
                iSwApp = userAddin.SwApp;
                CreatePropertyManagerPage();
            }
            else
            {
                MessageBox.Show("SwAddin not set.");
            }
        }

        /// <summary>
        /// Creates the page object and adds all tabs, groups and controls, but only if SolidWorks
        /// reports status Okay. A failed creation produces no message here; the page stays null or
        /// stays without controls.
        /// </summary>
        protected void CreatePropertyManagerPage()
        {
            // Start value only. The ref argument of CreatePropertyManagerPage overwrites it with
            // the creation status that is compared below.
            int Errors = -1;
            // Okay and Cancel buttons, plus option flag 8192.
            int options = (int)(swPropertyManagerPageOptions_e.swPropertyManagerOptions_OkayButton | swPropertyManagerPageOptions_e.swPropertyManagerOptions_CancelButton) | 8192;

            // A new handler is made on each page creation and handed to SolidWorks together with
            // the page, so that page's events arrive at this handler.
            handler = new PMPHandler(userAddin, pwFKM);

            swPropertyPage = (IPropertyManagerPage2)iSwApp.CreatePropertyManagerPage("Rechnerischer Festigkeitsnachweis nach FKM-Richtlinie", options, handler, ref Errors);

            if (swPropertyPage != null)
            {
                // Controls are added only for status Okay. Any other status leaves a page object
                // whose control fields are all null.
                if (Errors == (int)swPropertyManagerPageStatus_e.swPropertyManagerPage_Okay)
                {
                    try
                    {
                        AddControls();
                    }
                    catch (Exception ex)
                    {
                        // An exception while building controls stops AddControls at that point and
                        // reports only the message text. Controls created before the failure
                        // remain; later ones stay null.
                        iSwApp.SendMsgToUser2(ex.Message, 0, 0);
                    }
                }
            }
        }

        /// <summary>
        /// Creates a label and a number box in the given group and registers the number box
        /// </summary>
        /// <param name="label">Label to the left of the box, when empty no label is shown</param>
        /// <param name="control">Number box settings, when empty no number box is created</param>
        /// <param name="range">Only used for numerical values</param>
        public void CreateControl(ref IPropertyManagerPageGroup group, ref IPropertyManagerPageLabel label_cntrl, ref IPropertyManagerPageNumberbox cntrl, Object[] label, Object[] control, Object[] range = null)
        {
            if (range == null)
                range = new Object[] { 0, 1000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 };
            // Label and control arrays follow the AddControl argument order: ID, control type,
            // caption, alignment, options, tooltip. The casts unbox each element, so ID and
            // options must be boxed int and type and alignment boxed short. A boxed int in a short
            // slot throws InvalidCastException.
            if (label.Length > 0)
                label_cntrl = (IPropertyManagerPageLabel)group.AddControl((int)label[0], (short)label[1], (string)label[2], (short)label[3], (int)label[4], (string)label[5]);
            if (control.Length > 0)
            {
                cntrl = (IPropertyManagerPageNumberbox)group.AddControl((int)control[0], (short)control[1], (string)control[2], (short)control[3], (int)control[4], (string)control[5]);
                cntrl.Style = (int)swNumberboxStyle_e.swNumberBoxStyle_ComboEditBox;
                // The limits come from range[0] and range[1], as inclusive bounds with step values
                // of 1. For example, the temperature box gets -273 to 5000.
                cntrl.SetRange2((int)range[2], Convert.ToDouble(range[0]), Convert.ToDouble(range[1]), true, 1, 1, 1);
                // The displayed unit is range[3], which is 0 in every call in this file.
                cntrl.DisplayedUnit = (int)range[3];
            }

            // Registers the box under its control ID. If the ID is already present, the first
            // control is kept.
            if (!dictTextboxCntrls.ContainsKey((int)control[0]))
                dictTextboxCntrls.Add((int)control[0], cntrl);
        }

        /// <summary>
        /// To add controls in PropertyManager page.
        /// </summary>
        protected void AddControls()
        {
            // Control type, alignment and option values start at -1 and are assigned before first
            // use below. options is reused, first for the group boxes and then for the controls.
            short controlTypeTextbox = -1;
            short controlType = -1;
            short controlTypeCombobox = -1;
            short controlTypeCheckbox = -1;
            short controlTypeButton = -1;
            short controlTypeNumberbox = -1;
            short align = -1;
            int options = -1;
            int optionsTextbox = -1;

            // One-element filter list for the face selection box, filled with swSelFACES below.
            int[] activeEntityTypesArray1 = new int[1];

            // Tabs appear in the order they are added: Allgemein, Statisch, Ermüdung. Each tab
            // icon is written from an embedded resource to a file by the addin's bitmap helper,
            // and the returned file name is passed to AddTab.
            tab1 = swPropertyPage.AddTab(tab1ID, "Allgemein", 
                                         userAddin.iBmp.CreateFileFromResourceBitmap("DraveTra.PWSimExtender.res.toolbar_20x20.bmp", userAddin.thisAssembly), 0);
            tab2 = swPropertyPage.AddTab(tab2ID, "Statisch", 
                                         userAddin.iBmp.CreateFileFromResourceBitmap("DraveTra.PWFKM.res.toolbar_20x20.bmp", userAddin.thisAssembly), 0);
            tab3 = swPropertyPage.AddTab(tab3ID, "Ermüdung", 
                                         userAddin.iBmp.CreateFileFromResourceBitmap("DraveTra.PWFKM.res.toolbar_20x20.bmp", userAddin.thisAssembly), 0);

            //add infos
            options = (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Visible;
            // Infos is added first, so it sits above the input group on the first tab. It is
            // visible but not expanded until Show finds history entries.
            group4 = (IPropertyManagerPageGroup)tab1.AddGroupBox(group4ID, "Infos", options);

            options = (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Visible | (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded;
            group1 = (IPropertyManagerPageGroup)tab1.AddGroupBox(group1ID, "Allgemein - Eingabewerte", options);

            // The static and fatigue groups carry a check box in their header. Show and
            // LoadSettings set group2.Checked and group3.Checked from the calculation mode.
            options = (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Checkbox | (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Visible | (int)swAddGroupBoxOptions_e.swGroupBoxOptions_Expanded;
            group2 = (IPropertyManagerPageGroup)tab2.AddGroupBox(group2ID, "Statischer Festigkeitsnachweis - Eingabewerte", options);
            group3 = (IPropertyManagerPageGroup)tab3.AddGroupBox(group3ID, "Ermüdungsfestigkeitsnachweis - Eingabewerte", options);

            controlTypeTextbox = (short)swPropertyManagerPageControlType_e.swControlType_Textbox;
            controlTypeNumberbox = (short)swPropertyManagerPageControlType_e.swControlType_Numberbox;
            controlType = (short)swPropertyManagerPageControlType_e.swControlType_Label;
            controlTypeCombobox = (short)swPropertyManagerPageControlType_e.swControlType_Combobox;
            controlTypeCheckbox = (short)swPropertyManagerPageControlType_e.swControlType_Checkbox;
            controlTypeButton = (short)swPropertyManagerPageControlType_e.swControlType_BitmapButton;
            align = (short)swPropertyPageControlLeftAlign_e.swControlAlign_LeftEdge;
            // Regular controls get visible plus enabled. optionsTextbox lacks the enabled flag and
            // is used only for the material text box.
            options = (int)swAddControlOptions_e.swControlOptions_Visible | (int)swAddControlOptions_e.swControlOptions_Enabled;
            optionsTextbox = (int)swAddControlOptions_e.swControlOptions_Visible;

            // The history combo starts empty and Show fills it. This null check and the ones below
            // skip setup for any control SolidWorks did not create.
            cmb_lastCalculations = (IPropertyManagerPageCombobox)group4.AddControl(cmb_lastCalculations_ID, controlTypeCombobox, "", align, options, "");
            if (cmb_lastCalculations != null)
                ((IPropertyManagerPageControl)cmb_lastCalculations).Width = 60;
            
            // Empty caption at creation; the result text comes later from LoadSettings.
            lb_Ergebnis = (IPropertyManagerPageLabel)group4.AddControl(lb_Ergebnis_ID, controlType, "", align, options, "");

            btn_exportInput = (IPropertyManagerPageBitmapButton)group4.AddControl(btn_exportInput_ID, controlTypeButton, "Eingabewerte Exportieren", align, options, "Eingabewerte exportieren (Es muss mindestens eine Berechnung mit diesen Werten durchgeführt werden)");
            if (btn_exportInput != null)
            {
                // Every bitmap button gets its image the same way: BitmapHandler writes an
                // embedded PNG from this assembly to a file, and that file name goes to
                // SetBitmapsByName2 with an empty second name.
                string filename = new BitmapHandler().CreateFileFromResourceBitmap("DraveTra.PWSimExtender.res.document-export.png", Assembly.GetAssembly(this.GetType()));
                btn_exportInput.SetBitmapsByName2(filename, "");

                IPropertyManagerPageControl cntrl = (IPropertyManagerPageControl)btn_exportInput;
                // Disabled at creation; Show enables it once pwFKM.cFKMCalc exists. Top and Left
                // are fixed positions inside the Infos group.
                cntrl.Enabled = false;
                cntrl.Top = 0;
                // The clear button is placed at 90 on the same top line.
                cntrl.Left = 65;
            }

            btn_clearLastCalculations = (IPropertyManagerPageBitmapButton)group4.AddControl(btn_clearLastCalculations_ID, controlTypeButton, "", align, options, "Liste der letzten Berechnungsergebnisse leeren");
            if (btn_clearLastCalculations != null)
            {
                string filename = new BitmapHandler().CreateFileFromResourceBitmap("DraveTra.PWSimExtender.res.filterRemove.png", Assembly.GetAssembly(this.GetType()));
                btn_clearLastCalculations.SetBitmapsByName2(filename, "");

                IPropertyManagerPageControl cntrl = (IPropertyManagerPageControl)btn_clearLastCalculations;
                cntrl.Top = 0;
                cntrl.Left = 90;
            }

            // Import sits in the input group of the first tab, above the face selection. Unlike
            // export, it is enabled from the start.
            btn_importInput = (IPropertyManagerPageBitmapButton)group1.AddControl(btn_importInput_ID, controlTypeButton, "Eingabewerte Importieren", align, options, "Eingabewerte aus Datei importieren");
            if (btn_importInput != null)
            {
                string filename = new BitmapHandler().CreateFileFromResourceBitmap("DraveTra.PWSimExtender.res.document-import.png", Assembly.GetAssembly(this.GetType()));
                btn_importInput.SetBitmapsByName2(filename, "");
            }


            // The tooltip states that an empty face selection means the whole solid body is
            // calculated; the selection box itself demands no minimum.
            lb_faces = (IPropertyManagerPageLabel)group1.AddControl(lb_faces_ID, controlType, "(Optional) Berechnung für ausgewählte Flächen: ", align, options, "Ist keine Fläche ausgewählt, wird die Berechnung für den gesamten Volumenkörper durchgeführt.");
            sb_faces = (IPropertyManagerPageSelectionbox)group1.AddControl(sb_faces_ID, (short)swPropertyManagerPageControlType_e.swControlType_Selectionbox, "Flächenauswahl", align, options, "");
            if (sb_faces != null)
            {
                // Faces only, no repeated selection of the same face, 60 units tall. LoadSettings
                // later selects the stored faces in the model after clearing the selection.
                sb_faces.AllowMultipleSelectOfSameEntity = false;
                sb_faces.Height = 60;
                activeEntityTypesArray1[0] = (int)swSelectType_e.swSelFACES;
                sb_faces.SetSelectionFilters(activeEntityTypesArray1);
            }

            lb_Material = (IPropertyManagerPageLabel)group1.AddControl(lb_Material_ID, controlType, "Simulation Material", align, options, "");
            tb_Material = (IPropertyManagerPageTextbox)group1.AddControl(tb_Material_ID, controlTypeTextbox, "", align, optionsTextbox, "");

            // The four material check boxes have no paired label and no entry in
            // dictTextboxCntrls. Their states decide which inputs Show and LoadSettings enable.
            cb_Gussteil = (IPropertyManagerPageCheckbox)group1.AddControl(cb_Gussteil_ID, controlTypeCheckbox, "Gussteil:", align, options, "");
            cb_Duktil = (IPropertyManagerPageCheckbox)group1.AddControl(cb_Duktil_ID, controlTypeCheckbox, "Duktil:", align, options, "");
            cb_Surface = (IPropertyManagerPageCheckbox)group1.AddControl(cb_Surface_ID, controlTypeCheckbox, "Oberfläche poliert:", align, options, "");
            cb_Stahl = (IPropertyManagerPageCheckbox)group1.AddControl(cb_Stahl_ID, controlTypeCheckbox, "Stahl, GS:", align, options, "");
            
            // Strength values accept 0 to 10000, and Show's defaults of 370 for R_mN and 235 for
            // R_pN fall inside.
            CreateControl(ref group1, ref lb_R_mN, ref tb_R_mN, new Object[] { lb_R_mN_ID, controlType, "Normwert Zugfestigkeit (R_mN) in N/mm²", align, options, "Normwert Zugfestigkeit (R_mN) in N/mm²" }, 
                                                                new Object[] {  tb_R_mN_ID, controlTypeNumberbox, "", align,  options, "Normwert Zugfestigkeit (R_mN) in N/mm²" },
                                                                new Object[] {  0, 10000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group1, ref lb_R_pN, ref tb_R_pN, new Object[] { lb_R_pN_ID, controlType, "Normwert Fließgrenze (RpN) in N/mm²", align, options, "Normwert Fließgrenze (RpN) in N/mm²" }, 
                                                                new Object[] { tb_R_pN_ID,  controlTypeNumberbox, "", align, options, "Normwert Fließgrenze (RpN) in N/mm²" },
                                                                new Object[] {  0, 10000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // E gets a wide 0 to 1000000000 range, which covers the default 210000 and material
            // values in N/mm².
            CreateControl(ref group1, ref lb_E, ref tb_E, new Object[] { lb_E_ID, controlType, "E-Modul (E) in N/mm²", align, options, "E - Modul(E) in N / mm²" },
                                                          new Object[] { tb_E_ID,  controlTypeNumberbox, "", align, options, "E - Modul (E) in N / mm²" },
                                                          new Object[] { 0, 1000000000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // A null range means the default 0 to 1000 from CreateControl. Show and LoadSettings
            // compare A with 0.06 to decide whether Epsilon_0 can be edited.
            CreateControl(ref group1, ref lb_A, ref tb_A, new Object[] { lb_A_ID ,  controlType, "Bruchdehnung (A)", align, options, "Bruchdehnung (A)" },
                                                          new Object[] { tb_A_ID, controlTypeNumberbox, "", align, options, "Bruchdehnung (A)" }, null);
            CreateControl(ref group1, ref lb_d_eff, ref tb_d_eff, new Object[] { lb_d_eff_ID, controlType, "Effektiver Durchmesser (d_eff) in mm", align, options, "Effektiver Durchmesser (d_eff) in mm"},
                                                                  new Object[] { tb_d_eff_ID,  controlTypeNumberbox, "", align, options, "Effektiver Durchmesser (d_eff) in mm - Tab. 3.2.3" },
                                                                  new Object[] { 0,10000,(int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble,0 });
            CreateControl(ref group1, ref lb_d_eff_n, ref tb_d_eff_n, new Object[] { lb_d_eff_n_ID, controlType, "Effektiver Durchmesser Normwert  (d_eff_N) in mm", align, options, "" },
                                                                      new Object[] { tb_d_eff_n_ID, controlTypeNumberbox, "", align, options, "Effektiver Durchmesser Normwert  (d_eff_N) in mm - Tab. 3.2.1" }, null);
            // The a_dm, a_dp, K_A, Epsilon_0 and q boxes are all limited to 0 to 1.
            CreateControl(ref group1, ref lb_a_dm, ref tb_a_dm, new Object[] { lb_a_dm_ID, controlType, "Konstante (a_dm)", align, options, "" },
                                                                new Object[] { tb_a_dm_ID, controlTypeNumberbox, "", align, options, "Konstante (a_dm) - Tab. 3.2.1" },
                                                                new Object[] { 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group1, ref lb_a_dp, ref tb_a_dp, new Object[] { lb_a_dp_ID, controlType, "Konstante  (a_dp)", align, options, "" },
                                                                new Object[] { tb_a_dp_ID, controlTypeNumberbox, "", align, options, "Konstante  (a_dp) - Tab. 3.2.1" },
                                                                new Object[] { 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group1, ref lb_K_A, ref tb_K_A, new Object[] { lb_K_A_ID, controlType, "Anisotropiefaktor (K_A)", align, options, "Anisotropiefaktor (K_A) - Tab. 3.2.4" },
                                                              new Object[] { tb_K_A_ID, controlTypeNumberbox, "", align, options, "Anisotropiefaktor (K_A) - Tab. 3.2.4" },
                                                              new Object[] { 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // When this box is checked, Show and LoadSettings disable the K_p box created next.
            cb_plastischerFleck = (IPropertyManagerPageCheckbox)group1.AddControl(cb_plastischerFleck_ID, controlTypeCheckbox, "Plastischer Fleck:", align, options, "");
            CreateControl(ref group1, ref lb_K_p, ref tb_K_p, new Object[] { lb_K_p_ID, controlType, "Traglast / Grenzlast (K_p)", align, options, "Vollplastische Traglast / Elastische Grenzlast (K_p)" },
                                                              new Object[] { tb_K_p_ID, controlTypeNumberbox, "", align, options, "Vollplastische Traglast / Elastische Grenzlast (K_p)" }, null);
            CreateControl(ref group1, ref lb_Epsilon_0, ref tb_Epsilon_0, new Object[] { lb_Epsilon_0_ID, controlType, "Minimal ertragbare Dehnung (Epsilon_0)", align, options, "Minimal ertragbare Dehnung (Epsilon 0) - Tab. 3.3.1" },
                                                                          new Object[] { tb_Epsilon_0_ID, controlTypeNumberbox, "", align, options, "Minimal ertragbare Dehnung (Epsilon 0) - Tab. 3.3.1" },
                                                                          new Object[] { 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // j_S uses the default range, and Show's default for it is 1.
            CreateControl(ref group1, ref lb_j_S, ref tb_j_S, new Object[] { lb_j_S_ID, controlType, "Lastfaktor (j_s)", align, options, "Lastfaktor (j_s) - Tab, 3.1.1" },
                                                              new Object[] { tb_j_S_ID, controlTypeNumberbox, "", align, options, "Lastfaktor (j_s)" }, null);
            CreateControl(ref group1, ref lb_q, ref tb_q, new Object[] { lb_q_ID, controlType, "Duktilitätsfaktor (q)", align, options, "Duktilitätsfaktor (q) - Tab 3.1.1" },
                                                              new Object[] { tb_q_ID, controlTypeNumberbox, "", align, options, "Duktilitätsfaktor (q) - Tab 3.1.1" },
                                                              new Object[] { 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });

            //Temperatur
            ///////////////////////////////////////////////////////////////////////////////////////
            cb_useTemperature = (IPropertyManagerPageCheckbox)group1.AddControl(cb_useTemperature_ID, controlTypeCheckbox, "Temperatur", align, options, "");
            // Temperature accepts -273 to 5000 °C. The box is enabled only while cb_useTemperature
            // is checked.
            CreateControl(ref group1, ref lb_T, ref tb_T, new Object[] {   lb_T_ID,                controlType, "Temperatur (T) in °C", align, options, "" },   
                                                          new Object[] { tb_T_ID,                 controlTypeNumberbox, "", align, options, "Temperatur (T) in °C" }, 
                                                          new Object[] { -273, 5000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // Operating time accepts 0 to 1000000000 hours and follows the same temperature gate.
            CreateControl(ref group1, ref lb_t, ref tb_t, new Object[] {   lb_t_ID,                controlType, "Betriebsdauer (t) in h", align, options, "" },   
                                                          new Object[] { tb_t_ID,                  controlTypeNumberbox, "", align, options, "Betriebsdauer (t) in h" }, 
                                                          new Object[] { 0, 1000000000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            ///////////////////////////////////////////////////////////////////////////////////////

            //Group2
            CreateControl(ref group2, ref lb_f_Sigma1, ref tb_f_Sigma1, new Object[] {  lb_f_Sigma1_ID,  controlType, "Druckfestigkeitsfaktor Richtung 1 (f_Sigma1)", align, options, "Druckfestigkeitsfaktor Richtung 1 (f_Sigma1) - Tab. 3.2.5"},    
                                                                        new Object[] {  tb_f_Sigma1_ID, controlTypeNumberbox, "", align, options, "Druckfestigkeitsfaktor Richtung 1 (f_Sigma1) - Tab. 3.2.5" },  
                                                                        new Object[]{ 0, 5, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // The three f_Sigma and K_NL pairs accept 0 to 5 and are enabled only for castings
            // (cb_Gussteil). Show sets all six to 1.
            CreateControl(ref group2, ref lb_K_NL1, ref tb_K_NL1, new Object[] {      lb_K_NL1_ID,     controlType, " Graugussfaktor Richtung 1 (K_NL1)", align, options, "Graugussfaktor Richtung 1 (K_NL1) - Tab. 3.3.2" },    
                                                                        new Object[] { tb_K_NL1_ID,     controlTypeNumberbox, "", align, options, "Graugussfaktor Richtung 1 (K_NL1) - Tab. 3.3.2" },  
                                                                        new Object[]{ 0, 5, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_f_Sigma2, ref tb_f_Sigma2, new Object[] {      lb_f_Sigma2_ID, controlType, "Druckfestigkeitsfaktor Richtung 2 (f_Sigma2)", align, options, "Druckfestigkeitsfaktor Richtung 2 (f_Sigma2) - Tab. 3.2.5"},    
                                                                        new Object[] { tb_f_Sigma2_ID,     controlTypeNumberbox, "", align, options, "Druckfestigkeitsfaktor Richtung 2 (f_Sigma2) - Tab. 3.2.5" },  
                                                                        new Object[]{ 0, 5, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_K_NL2, ref tb_K_NL2, new Object[] {            lb_K_NL2_ID,    controlType, "Graugussfaktor Richtung 2 (K_NL2)", align, options, "Graugussfaktor Richtung 2 (K_NL2) - Tab. 3.3.2" },    
                                                                        new Object[] { tb_K_NL2_ID,     controlTypeNumberbox, "", align, options, "Graugussfaktor Richtung 2 (K_NL2) - Tab. 3.3.2" },  
                                                                        new Object[]{ 0, 5, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_f_Sigma3, ref tb_f_Sigma3, new Object[] { lb_f_Sigma3_ID, controlType, "Druckfestigkeitsfaktor Richtung 3 (f_Sigma3)", align, options, "Druckfestigkeitsfaktor Richtung 3 (f_Sigma3) - Tab. 3.2.5"},    
                                                                        new Object[] { tb_f_Sigma3_ID, controlTypeNumberbox, "", align, options, "Druckfestigkeitsfaktor Richtung 3 (f_Sigma3) - Tab. 3.2.5"},  
                                                                        new Object[]{ 0, 5, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_K_NL3, ref tb_K_NL3, new Object[] {            lb_K_NL3_ID,    controlType, "Graugussfaktor Richtung 3 (K_NL3)", align, options, "Graugussfaktor Richtung 3 (K_NL3) - Tab. 3.3.2" },    
                                                                        new Object[] { tb_K_NL3_ID,     controlTypeNumberbox, "", align, options, "Graugussfaktor Richtung 3 (K_NL3) - Tab. 3.3.2" },  
                                                                        new Object[]{ 0, 5, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // The four safety factors use the default 0 to 1000 range. Show's defaults are j_p
            // 1.4, j_pt 1, j_m 1.8 and j_mt 1.4.
            CreateControl(ref group2, ref lb_J_p, ref tb_J_p, new Object[] {               lb_J_p_ID,     controlType, "Sicherheit gegen Fließen (j_p)", align, options, "Sicherheit gegen Fließen (j_p) - Tab. 3.5.1" },    
                                                                     new Object[] { tb_J_p_ID,          controlTypeNumberbox, "", align, options, "Sicherheit gegen Fließen (j_p) - Tab. 3.5.1" }, null);
            CreateControl(ref group2, ref lb_j_pt, ref tb_j_pt, new Object[] {            lb_j_pt_ID,    controlType, "Sicherheit gegen Fließen bei hoher Temperatur (j_pt)", align, options, "Sicherheit gegen Fließen bei hoher Temperatur (j_pt)" },    
                                                                     new Object[] { tb_j_pt_ID,         controlTypeNumberbox, "", align, options, "Sicherheit gegen Fließen bei hoher Temperatur (j_pt)" }, null);
            CreateControl(ref group2, ref lb_j_m, ref tb_j_m, new Object[] {             lb_j_m_ID,       controlType, "Sicherheit gegen Bruch (j_m)", align, options, "Sicherheit gegen Bruch (j_m) - Tab. 3.5.1" },    
                                                                     new Object[] { tb_j_m_ID,          controlTypeNumberbox, "", align, options, "Sicherheit gegen Bruch (j_m) - Tab. 3.5.1" }, null);
            CreateControl(ref group2, ref lb_J_mt, ref tb_J_mt, new Object[] {            lb_J_mt_ID,    controlType, "Sicherheit gegen Bruch bei hoher Temperatur (j_mt)", align, options, "Sicherheit gegen Bruch bei hoher Temperatur (j_mt)" },    
                                                                     new Object[] { tb_J_mt_ID,         controlTypeNumberbox, "", align, options, "Sicherheit gegen Bruch bei hoher Temperatur (j_mt)" }, null);

            // The combo's selected index is stored as auslastungStatischInput.iWerkstoff_KTmp and
            // restored by LoadSettings.
            lb_werkstoff_KTmp = (IPropertyManagerPageLabel)group2.AddControl(lb_werkstoff_KTmp_ID, controlType, "Werkstoff (KTm / KTp)", align, options, "Werkstoff (KTm / KTp)");
            cmb_werkstoff_KTmp = (IPropertyManagerPageCombobox)group2.AddControl(cmb_werkstoff_KTmp_ID, controlTypeCombobox, "Werkstoff (KTm / KTp)", align, options, "Werkstoff (KTm / KTp)");
            if (cmb_werkstoff_KTmp != null)
            {
                // Item order fixes the stored index, from 0 Feinkornbaustahl to 5 nicht
                // aushärtbares Aluminium. Reordering or inserting items changes how saved indices
                // map to materials.
                cmb_werkstoff_KTmp.AddItems(new string[] { "Feinkornbaustahl", "Anderer Stahl", "Gussstahl", "Gusseisen", "Aushärtbares Aluminium", "nicht aushärtbares Aluminium" });
            }

            // K_Tm, K_Ttm, K_Tp and K_Ttp use the default range and are set to 1 by Show. Like the
            // constants that follow, they are enabled only with cb_useTemperature.
            CreateControl(ref group2, ref lb_K_Tm, ref tb_K_Tm, new Object[] {     lb_K_Tm_ID,     controlType, "Temperaturfaktor (K_Tm)", align, options, "Temperaturfaktor (K_Tm)" },    
                                                                     new Object[] {   tb_K_Tm_ID,     controlTypeNumberbox, "", align, options, "Temperaturfaktor (K_Tm)" }, null);
            CreateControl(ref group2, ref lb_K_Ttm, ref tb_K_Ttm, new Object[] {   lb_K_Ttm_ID,     controlType, "Temperaturfaktor (K_Ttm)", align, options, "Temperaturfaktor (K_Ttm)" },    
                                                                     new Object[] {  tb_K_Ttm_ID,     controlTypeNumberbox, "", align, options, "Temperaturfaktor (K_Ttm)" }, null);
            CreateControl(ref group2, ref lb_K_Tp, ref tb_K_Tp, new Object[] {   lb_K_Tp_ID,     controlType, "Temperaturfaktor (K_Tp)", align, options, "Temperaturfaktor (K_Tp)" },    
                                                                     new Object[] {  tb_K_Tp_ID,     controlTypeNumberbox, "", align, options, "" }, null);
            CreateControl(ref group2, ref lb_K_Ttp, ref tb_K_Ttp, new Object[] { lb_K_Ttp_ID,     controlType, "Temperaturfaktor (K_Ttp)", align, options, "Temperaturfaktor (K_Ttp)" },    
                                                                     new Object[] {   tb_K_Ttp_ID,     controlTypeNumberbox, "", align, options, "" }, null);
            // C_m, C_p and the a_T, b_T and c_T constants accept -100 to 100.
            CreateControl(ref group2, ref lb_C_m, ref tb_C_m, new Object[] {     lb_C_m_ID,     controlType, " (C_m)", align, options, " (C_m)" },    
                                                                     new Object[] {    tb_C_m_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_C_p, ref tb_C_p, new Object[] {    lb_C_p_ID,     controlType, " (C_p)", align, options, " (C_p)" },    
                                                                     new Object[] {  tb_C_p_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // a_Tm accepts 0 to 10; K_f, K_V, K_NLE and a_TD use the same bound.
            CreateControl(ref group2, ref lb_a_Tm, ref tb_a_Tm, new Object[] {    lb_a_Tm_ID,    controlType, " (a_Tm)", align, options, " (a_Tm)" },    
                                                                     new Object[] {  tb_a_Tm_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ 0, 10, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_a_Ttm, ref tb_a_Ttm, new Object[] {   lb_a_Ttm_ID,    controlType, " (a_Ttm)", align, options, " (a_Ttm)" },    
                                                                     new Object[] {  tb_a_Ttm_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_a_Ttp, ref tb_a_Ttp, new Object[] {   lb_a_Ttp_ID,    controlType, " (a_Ttp)", align, options, " (a_Ttp)" },    
                                                                     new Object[] { tb_a_Ttp_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_b_Ttm, ref tb_b_Ttm, new Object[] {    lb_b_Ttm_ID,    controlType, " (b_Ttm)", align, options, " (b_Ttm)" },    
                                                                     new Object[] {  tb_b_Ttm_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_b_Ttp, ref tb_b_Ttp, new Object[] {  lb_b_Ttp_ID,     controlType, " (b_Ttp)", align, options, " (b_Ttp)" },    
                                                                     new Object[] {  tb_b_Ttp_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_c_Ttm, ref tb_c_Ttm, new Object[] {   lb_c_Ttm_ID,    controlType, " (c_Ttm)", align, options, " (c_Ttm)" },    
                                                                     new Object[] {  tb_c_Ttm_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group2, ref lb_c_Ttp, ref tb_c_Ttp, new Object[] {    lb_c_Ttp_ID,    controlType, " (c_Ttp)", align, options, " (c_Ttp)" },    
                                                                     new Object[] {  tb_c_Ttp_ID,     controlTypeNumberbox, "", align, options, "" }, 
                                                                     new Object[]{ -100, 100, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });

            //Group3
            lb_festigkeit = (IPropertyManagerPageLabel)group3.AddControl(lb_festigkeit_ID, controlType, "Festigkeit", align, options, "");
            // Two items: index 0 Zeitfestigkeit and 1 Dauerfestigkeit. Show selects 0 by default,
            // and LoadSettings restores iFestigkeit.
            cmb_festigkeit = (IPropertyManagerPageCombobox)group3.AddControl(cmb_festigkeit_ID, controlTypeCombobox, "Festigkeit", align, options, "");
            if (cmb_festigkeit != null)
            {
                cmb_festigkeit.AddItems(new string[] { "Zeitfestigkeit", "Dauerfestigkeit" });
            }

            lb_Ueberlastfall = (IPropertyManagerPageLabel)group3.AddControl(lb_Ueberlastfall_ID, controlType, "Überlastfall", align, options, "");
            // Unlike the other combos, this one has an empty caption; the label above carries the
            // text.
            cmb_Ueberlastfall = (IPropertyManagerPageCombobox)group3.AddControl(cmb_Ueberlastfall_ID, controlTypeCombobox, "", align, options, "");
            if (cmb_Ueberlastfall != null)
            {
                cmb_Ueberlastfall.AddItems(new string[] { "F1", "F2", "F3", "F4" });
            }

            // Delta_S is built in group3 with a range of 0 to 1000 and a Show default of 5.
            CreateControl(ref group3, ref lb_Delta_S, ref tb_Delta_S, new Object[] {     lb_Delta_S_ID,  controlType, "Abstand (Delta_S) in mm:", align,options, "Abstand (Delta_S) in mm" },  
                                                                      new Object[] {    tb_Delta_S_ID,  controlTypeNumberbox, "", align, options, "Abstand (Delta_S) in mm" },  
                                                                      new Object[] { 0, 1000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_f_wSigma, ref tb_f_wSigma, new Object[] {   lb_f_wSigma_ID, controlType, "Zugdruckwechselfestigkeitsfaktor (f_wSigma)", align, options, "Zugdruckwechselfestigkeitsfaktor (f_wSigma)" },    
                                                                      new Object[] { tb_f_wSigma_ID, controlTypeNumberbox, "", align, options, "Zugdruckwechselfestigkeitsfaktor" },  
                                                                      new Object[]{ 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_j_F, ref tb_j_F, new Object[] {     lb_j_F_ID,        controlType, "Material-Sicherheitsfaktor (j_F)", align, options, "Material-Sicherheitsfaktor (j_F) - Tab. 4.5.1" },    
                                                                     new Object[] {  tb_j_F_ID,        controlTypeNumberbox, "", align, options, "Material-Sicherheitsfaktor" }, null);
            CreateControl(ref group3, ref lb_j_G, ref tb_j_G, new Object[] {     lb_j_G_ID,        controlType, "Guss-Sicherheitsfaktor (j_G)", align, options, "Guss-Sicherheitsfaktor (j_G) - Tab. 4.5.1" },    
                                                                     new Object[] {  tb_j_G_ID,        controlTypeNumberbox, "", align, options, "Guss-Sicherheitsfaktor" }, null);
            CreateControl(ref group3, ref lb_K_f, ref tb_K_f, new Object[] {      lb_K_f_ID,        controlType, "Schätzwert der Kerbwirkungszahl (K_f)", align, options, "Schätzwert der Kerbwirkungszahl (K_f) - Tab. 4.3.1" },    
                                                                new Object[] {  tb_K_f_ID,            controlTypeNumberbox, "", align, options, "Schätzwert der Kerbwirkungszahl" },
                                                                new Object[]{ 0, 10, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_K_V, ref tb_K_V, new Object[] {      lb_K_V_ID,        controlType, "Randschichtfaktor (K_V)", align, options, "Randschichtfaktor (K_V) - Tab. 4.3.7" },    
                                                                new Object[] {  tb_K_V_ID,            controlTypeNumberbox, "", align, options, "Randschichtfaktor"  },
                                                                new Object[]{ 0, 10, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_K_S, ref tb_K_S, new Object[] {          lb_K_S_ID,    controlType, "Schutzschichtfaktor (K_S)", align, options, "Schutzschichtfaktor (K_S) - Diagramm 4.3-6" },    
                                                                new Object[] {  tb_K_S_ID,            controlTypeNumberbox, "", align, options , "Schutzschichtfaktor" },
                                                                new Object[]{ 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_K_NLE, ref tb_K_NLE, new Object[] {      lb_K_NLE_ID,    controlType, "GJL Faktor (K_NLE)", align, options, "GJL Faktor (K_NLE) - Tab. 4.3.8" },    
                                                                new Object[] {  tb_K_NLE_ID,          controlTypeNumberbox, "", align, options, "GJL Faktor" },
                                                                new Object[]{ 0, 10, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_R_z, ref tb_R_z, new Object[] {      lb_R_z_ID,      controlType, "Mittlere Rauheit der Oberfläche (R_z) in μm", align, options, "Mittlere Rauheit der Oberfläche (R_z) in μm" },    
                                                                new Object[] {  tb_R_z_ID,            controlTypeNumberbox, "", align, options, "Mittlere Rauheit der Oberfläche (R_z) in μm" }, null);
            CreateControl(ref group3, ref lb_a_RSigma, ref tb_a_RSigma, new Object[] {   lb_a_RSigma_ID,controlType, "Konstante (aR_Sigma)", align, options, "Konstante (aR_Sigma) - Tab. 4.3.5" },    
                                                                new Object[] {  tb_a_RSigma_ID,       controlTypeNumberbox, "", align, options, "" },
                                                                new Object[]{ 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_mNMin, ref tb_mNMin, new Object[] {    lb_mNMin_ID,      controlType, "Konstante (R_mN_Min)", align, options, "Konstante (R_mN_Min)" },    
                                                                new Object[] {  tb_mNMin_ID,          controlTypeNumberbox, "", align, options, ""  }, null);
            CreateControl(ref group3, ref lb_a_M, ref tb_a_M, new Object[] {        lb_a_M_ID,        controlType, "Konstante (a_M)", align, options, "Konstante (a_M) - Tab. 4.4.1" },    
                                                                new Object[] {  tb_a_M_ID,            controlTypeNumberbox, "", align, options, "Konstante a_M (Tabelle 4.4.1)" },
                                                                new Object[]{ 0, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_b_M, ref tb_b_M, new Object[] {        lb_b_M_ID,        controlType, "Konstante (b_M)", align, options, "Konstante (b_M) - Tab. 4.4.1" },    
                                                                new Object[] {  tb_b_M_ID,            controlTypeNumberbox, "", align, options, "Konstante b_M (Tabelle 4.4.1)" },
                                                                new Object[]{ -1, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // The stress ratio R is bounded to -1 to 1, and Show's default of -0.3 lies inside.
            CreateControl(ref group3, ref lb_R, ref tb_R, new Object[] {        lb_R_ID,            controlType, "Spannungsverhältnis (R)", align, options, "Spannungsverhältnis (R)" },    
                                                                new Object[] {  tb_R_ID,            controlTypeNumberbox, "", align, options, "Spannungsverhältnis (R)" },
                                                                new Object[]{ -1, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // The maximum 500000000000 is a long literal that CreateControl converts to double.
            // Show's default is 10000000 cycles.
            CreateControl(ref group3, ref lb_N_quer, ref tb_N_quer, new Object[] {  lb_N_quer_ID,      controlType, "Geforderte Zyklenzahl (N_quer)", align, options, "Geforderte Zyklenzahl (N_quer)" },    
                                                                new Object[] {  tb_N_quer_ID,         controlTypeNumberbox, "", align, options, "Geforderte Zyklenzahl (N_quer)" },
                                                                new Object[]{ 0, 500000000000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            CreateControl(ref group3, ref lb_a_G, ref tb_a_G, new Object[] {    lb_a_G_ID,        controlType, "Konstante (a_G)", align, options, "Konstante (a_G) - Tab. 4.3.2" },    
                                                                new Object[] {  tb_a_G_ID,            controlTypeNumberbox, "", align, options, "Konstante (a_G)" },
                                                                new Object[]{ -1, 1, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            // b_G accepts up to 10000, which covers Show's default of 2700.
            CreateControl(ref group3, ref lb_b_G, ref tb_b_G, new Object[] {    lb_b_G_ID,        controlType, "Konstante (b_G)", align , options, "Konstante (b_G) - Tab 4.3.2" },    
                                                                new Object[] {  tb_b_G_ID,            controlTypeNumberbox, "", align, options, "Konstante (b_G)" },
                                                                new Object[]{ 0, 10000, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
            
            // The K_TD list has five items with a single Aluminium entry, unlike the six-item KTmp
            // list. The same index can therefore mean different materials in the two combos; index
            // 4, for example, is Aluminium here but Aushärtbares Aluminium there.
            lb_werkstoff_K_TD = (IPropertyManagerPageLabel)group3.AddControl(lb_werkstoff_K_TD_ID, controlType, "Werkstoff (K_TD)", align, options, "");
            cmb_werkstoff_K_TD = (IPropertyManagerPageCombobox)group3.AddControl(cmb_werkstoff_K_TD_ID, controlTypeCombobox, "Werkstoff (K_TD)", align, options, "");
            if (cmb_werkstoff_K_TD != null)
            {
                cmb_werkstoff_K_TD.AddItems(new string[] { "Feinkornbaustahl", "Anderer Stahl", "Gussstahl", "Gusseisen", "Aluminium"});
            }
            // a_TD is the last control created. It shares the temperature gate, but Show's default
            // branch gives it no value.
            CreateControl(ref group3, ref lb_a_TD, ref tb_a_TD, new Object[] { lb_a_TD_ID, controlType, "Konstante (a_TD)", align, options, "Konstante (a_TD)" },
                                                                new Object[] { tb_a_TD_ID, controlTypeNumberbox, "", align, options, "Konstante (a_TD)" },
                                                                new Object[] { 0, 10, (int)swNumberboxUnitType_e.swNumberBox_UnitlessDouble, 0 });
        }

        

        /// <summary>
        /// To show PropertyManager page on active document.
        /// </summary>
        public void Show()
        {
            // Runs only when the page was created and the license is valid. A missing page with a
            // valid license does nothing; without a license, only the message below is sent.
            if (swPropertyPage != null && pwFKM.IsLicensed)
            {

                // Takes the active document as ModelDoc2 and widens its FeatureManager pane to 400
                // before the page is shown.
                ModelDoc2 swModel = (ModelDoc2)iSwApp.ActiveDoc;
                swModel.SetFeatureManagerWidth(400);

                //fill last calculation results combobox
                string[] sLastCalculations = new string[pwFKM.arrLastCalculations.Count];
                CFKMCalculation currCalc;
                // Collects the BaseName of each earlier calculation in list order; the array
                // length equals the history count.
                for (int currInd = 0; currInd < pwFKM.arrLastCalculations.Count; currInd++)
                {
                    currCalc = (CFKMCalculation)pwFKM.arrLastCalculations[currInd];
                    sLastCalculations[currInd] = currCalc.BaseName;
                }
                // With an empty history, the combo keeps whatever items it already holds, and the
                // Infos group keeps its current expansion state.
                if (pwFKM.arrLastCalculations.Count > 0)
                {
                    group4.Expanded = true;
                    cmb_lastCalculations.Clear();
                    cmb_lastCalculations.AddItems(sLastCalculations);
                    // Selects the newest entry: with three entries, for example, the index is 2.
                    // The count is cast to short, the combo's index type.
                    cmb_lastCalculations.CurrentSelection = (short)(pwFKM.arrLastCalculations.Count - 1);
                }
                // Export becomes enabled once a current calculation exists in pwFKM and stays
                // enabled on later calls.
                if (pwFKM.cFKMCalc != null)
                {
                    ((IPropertyManagerPageControl)btn_exportInput).Enabled = true;
                }


                // Each Show starts a fresh calculation object. When history exists, LoadSettings
                // copies only the stored plots, material names and faces into it; the other stored
                // inputs go only into the controls.
                calc = new CFKMCalculation(pwFKM);
                
                // The name joins the active study name, a literal "{0}" kept in the string, an
                // underscore and the local time formatted yyMMdd_HHmmss. For example, study
                // "Study1" gives "Study1{0}_" followed by six date digits, "_" and six time digits
                // such as 140509 for 14:05:09.
                calc.BaseName = pwFKM.CwStudy.Name + "{0}_" + DateTime.Now.ToString ("yyMMdd_HHmmss");

                // The page is shown before any values are written, so the restored or default
                // values below go into controls that are already displayed.
                swPropertyPage.SetFocus(0);
                swPropertyPage.Show2(0);


                // Restores the newest history entry when there is one. The default branch below
                // runs only with an empty history.
                if (!LoadLastSettings(calc))
                {
                    // -1 marks a property as not read. A material value of exactly -1 is treated
                    // the same way.
                    double E = -1, RpN = -1, RmN = -1;
                    if (pwFKM.CwMaterial != null)
                    {
                        // Reading the name can throw. The message then goes to the user, and
                        // sCurrMaterial keeps the value the new calculation started with.
                        try
                        {
                            calc.sUsedMaterial = pwFKM.CwMaterial.MaterialName;
                            calc.sCurrMaterial = pwFKM.CwMaterial.MaterialName;
                        }
                        catch (Exception ex)
                        {
                            pwFKM.SwApp.SendMsgToUser(ex.Message);
                        }
                        // An empty name skips both the property reads and the database lookup. All
                        // three values then stay -1, and the fixed defaults below are used without
                        // a warning.
                        if (calc.sCurrMaterial != string.Empty)
                        {
                            int Error = -1;
                            try
                            {
                                // EX, SIGYLD and SIGXT are read into E, R_pN and R_mN in that
                                // order. If one call throws, the later reads are skipped and keep
                                // -1, which leads into the database lookup.
                                E = pwFKM.CwMaterial.GetPropertyByName((int)PWSimModel.MaterialPropertyId_e.msDoubleId, "EX", out Error);
                                RpN = pwFKM.CwMaterial.GetPropertyByName((int)PWSimModel.MaterialPropertyId_e.msDoubleId, "SIGYLD", out Error);
                                RmN = pwFKM.CwMaterial.GetPropertyByName((int)PWSimModel.MaterialPropertyId_e.msDoubleId, "SIGXT", out Error);
                            }
                            catch (Exception ex)
                            {
                                userAddin.SwApp.SendMsgToUser(ex.Message);
                            }
                            
                            if (E == -1 || RpN == -1 || RmN == -1)
                            {
                                // The lookup uses the material name. Its out parameters replace
                                // all three values, including any the simulation material had
                                // already supplied.
                                pwFKM.ParseMaterialDatabase(calc.sCurrMaterial, out E, out RpN, out RmN);
                                if (E == -1 || RpN == -1 || RmN == -1)
                                {
                                    userAddin.SwApp.SendMsgToUser("Die Material Eigenschaften 'EX', 'SIGYLD' und 'SIGXT' des verwendeten Simulation Materials konnten nicht ausgelesen werden. Bitte prüfen Sie die Eingabeparameter 'E', 'RpN', und 'RmN'.");
                                }
                            }
                        }
                    }

                    // Sets the group header check boxes from the new calculation's mode: statics
                    // only checks group2, fatigue only checks group3, and both checks both. Any
                    // other mode leaves the groups unchanged. The result label is cleared in all
                    // three cases.
                    switch (calc.CalcMode)
                    {
                        case CFKMCalculation.CalcMode_e.STATISCH:
                            lb_Ergebnis.Caption = "";
                            group2.Checked = true;
                            group3.Checked = !group2.Checked;
                            break;
                        case CFKMCalculation.CalcMode_e.ERMUEDUNG:
                            lb_Ergebnis.Caption = "";
                            group3.Checked = true;
                            group2.Checked = !group3.Checked;
                            break;
                        case CFKMCalculation.CalcMode_e.BEIDE:
                            lb_Ergebnis.Caption = "";
                            group2.Checked = true;
                            group3.Checked = true;
                            break;
                    }

                    // Default input values. d_eff, d_eff_n, a_dm, a_dp, T, t, the temperature
                    // constants, both material combos and the Stahl, plastic-spot and temperature
                    // check boxes are not written here, so they keep whatever the controls already
                    // hold.
                    tb_Material.Text = calc.sCurrMaterial;
                    tb_Delta_S.Value = 5;
                    // Material values still at -1 fall back to fixed defaults: 235 for R_pN, 370
                    // for R_mN and 210000 for E. For example, a material missing only SIGXT after
                    // the lookup gets R_mN 370 and keeps its own E and R_pN.
                    tb_R_pN.Value = RpN != -1 ? RpN : 235;
                    tb_R_mN.Value = RmN != -1 ? RmN : 370;
                    tb_E.Value = E != -1 ? E : 210000;
                    tb_K_A.Value = 0.9;
                    tb_Epsilon_0.Value = 0.05;
                    cb_Gussteil.Checked = false;
                    cb_Duktil.Checked = true;
                    cb_Surface.Checked = false;
                    tb_A.Value = 0.2;
                    tb_j_S.Value = 1;
                    tb_q.Value = 0;

                    ((PropertyManagerPageControl)tb_K_p).Enabled = !cb_plastischerFleck.Checked;
                    // Epsilon_0 can be edited only for non-steel with an elongation A of at least
                    // 0.06. cb_Stahl is not reset in this branch, so its current state counts.
                    // With the default A of 0.2 and Stahl clear, the box is enabled; with A at
                    // 0.05 it would be disabled.
                    if (cb_Stahl.Checked)
                    {
                        ((PropertyManagerPageControl)tb_Epsilon_0).Enabled = false;
                    }
                    else if (tb_A.Value < 0.06)
                    {
                        ((PropertyManagerPageControl)tb_Epsilon_0).Enabled = false;
                    }
                    else
                    {
                        ((PropertyManagerPageControl)tb_Epsilon_0).Enabled = true ;
                    }

                    ((PropertyManagerPageControl)tb_T).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_t).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)cmb_werkstoff_KTmp).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_K_Tm).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_K_Tp).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_K_Ttm).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_K_Ttp).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_C_m).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_C_p).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_a_Tm).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_a_Ttm).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_a_Ttp).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_b_Ttm).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_b_Ttp).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_c_Ttm).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_c_Ttp).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)cmb_werkstoff_K_TD).Enabled = cb_useTemperature.Checked;
                    ((PropertyManagerPageControl)tb_a_TD).Enabled = cb_useTemperature.Checked;

                    // Static-check defaults; the f_Sigma, K_NL and temperature factors start at 1.
                    // The enable lines that follow read cb_Gussteil, which this branch set to
                    // false above, so the casting inputs start disabled.
                    tb_j_m.Value = 1.8;
                    tb_J_mt.Value = 1.4;
                    tb_J_p.Value = 1.4;
                    tb_j_pt.Value = 1; 
                    tb_f_Sigma1.Value = 1;
                    tb_K_NL1.Value = 1;
                    tb_f_Sigma2.Value = 1;
                    tb_K_NL2.Value = 1;
                    tb_f_Sigma3.Value = 1;
                    tb_K_NL3.Value = 1;
                    tb_K_Tm.Value = 1;
                    tb_K_Ttm.Value = 1;
                    tb_K_Tp.Value = 1;
                    tb_K_Ttp.Value = 1;
                    ((PropertyManagerPageControl)tb_j_G).Enabled = cb_Gussteil.Checked;
                    ((PropertyManagerPageControl)tb_f_Sigma1).Enabled = cb_Gussteil.Checked;
                    ((PropertyManagerPageControl)tb_f_Sigma2).Enabled = cb_Gussteil.Checked;
                    ((PropertyManagerPageControl)tb_f_Sigma3).Enabled = cb_Gussteil.Checked;
                    ((PropertyManagerPageControl)tb_K_NL1).Enabled = cb_Gussteil.Checked;
                    ((PropertyManagerPageControl)tb_K_NL2).Enabled = cb_Gussteil.Checked;
                    ((PropertyManagerPageControl)tb_K_NL3).Enabled = cb_Gussteil.Checked;

                    // Both combos start at their first item, Zeitfestigkeit and overload case F1.
                    // The fatigue factors below get fixed starting values.
                    cmb_festigkeit.CurrentSelection = 0;
                    cmb_Ueberlastfall.CurrentSelection = 0;
                    tb_f_wSigma.Value = 0.45;
                    tb_j_F.Value = 1.5;
                    tb_K_f.Value = 2;
                    tb_K_V.Value = 1;
                    tb_K_S.Value = 1;
                    tb_K_NLE.Value = 1;
                    tb_K_p.Value = 1;
                    tb_a_M.Value = 0.35;
                    tb_b_M.Value = -0.1;
                    tb_R.Value = -0.3;
                    tb_N_quer.Value = 10000000;
                    tb_a_G.Value = 0.5;
                    tb_b_G.Value = 2700;
                    tb_a_RSigma.Value = 0.22;

                    tb_mNMin.Value = 400;
                    tb_R_z.Value = 2;

                    ((PropertyManagerPageControl)tb_j_G).Enabled = cb_Gussteil.Checked;

                    ((PropertyManagerPageControl)tb_K_NLE).Enabled = cb_Gussteil.Checked;
                    // j_G is 1.4 for castings and 1 otherwise. Because cb_Gussteil was set false
                    // above, the default path writes 1.
                    if (cb_Gussteil.Checked)
                    {
                        tb_j_G.Value = 1.4;
                    }
                    else
                    {
                        tb_j_G.Value = 1;
                    }

                    ((PropertyManagerPageControl)tb_mNMin).Enabled = !cb_Surface.Checked;
                    ((PropertyManagerPageControl)tb_R_z).Enabled = !cb_Surface.Checked;
                }
            }
            else if (!pwFKM.IsLicensed)
            {
                //license deactivated
                iSwApp.SendMsgToUser("Die Lizenz für das Produkt 'PWSimExtender' ist nicht aktiviert. Öffnen Sie bitte den Lizenzdialog unter 'Hilfe'>'PWSimExtender Info/Lizenz...' und aktiveren Sie das Produkt.");
            }
        }

        /// <summary>
        /// Returns false for an empty history, so Show writes defaults instead. Otherwise it copies
        /// the newest entry into the controls and into currCalc and returns true.
        /// </summary>
        public bool LoadLastSettings(CFKMCalculation currCalc)
        {
            if (pwFKM.arrLastCalculations.Count == 0)
                return false;

            // The last list element is treated as newest, matching the item Show selects in the
            // history combo.
            LoadSettings((CFKMCalculation)pwFKM.arrLastCalculations[pwFKM.arrLastCalculations.Count - 1], currCalc);

            return true;
        }

        /// <summary>
        /// Writes the stored inputs of calc into the page controls and gives currCalc the result
        /// plots, current material and face selection. calc is the source entry and currCalc the
        /// calculation being prepared. The material name comes from the current simulation, not
        /// from calc.
        /// </summary>
        public void LoadSettings(CFKMCalculation calc, CFKMCalculation currCalc)
        {
            // Result plots are copied only while a current calculation exists in pwFKM.
            if (pwFKM.cFKMCalc != null)
            {
                currCalc.cwStatischResultPlot = calc.cwStatischResultPlot;
                currCalc.cwErmuedungResultPlot = calc.cwErmuedungResultPlot;
            }
            // Same -1 marker as in Show. Here the material name is read outside any try block, and
            // an exception from the property reads is caught with no message.
            double E = -1, RpN = -1, RmN = -1;

            if (pwFKM.CwMaterial != null)
            {
                currCalc.sUsedMaterial = pwFKM.CwMaterial.MaterialName;
                currCalc.sCurrMaterial = pwFKM.CwMaterial.MaterialName;
                if (currCalc.sCurrMaterial != string.Empty)
                {
                    int Error = -1;
                    try
                    {
                        E = pwFKM.CwMaterial.GetPropertyByName((int)PWSimModel.MaterialPropertyId_e.msDoubleId, "EX", out Error);
                        RpN = pwFKM.CwMaterial.GetPropertyByName((int)PWSimModel.MaterialPropertyId_e.msDoubleId, "SIGYLD", out Error);
                        RmN = pwFKM.CwMaterial.GetPropertyByName((int)PWSimModel.MaterialPropertyId_e.msDoubleId, "SIGXT", out Error);
                    }
                    catch (Exception)
                    {
                    }

                    if (E == -1 || RpN == -1 || RmN == -1)
                    {
                        // The lookup uses the current simulation material.
                        pwFKM.ParseMaterialDatabase(currCalc.sCurrMaterial, out E, out RpN, out RmN);
                        if (E == -1 || RpN == -1 || RmN == -1)
                        {
                            userAddin.SwApp.SendMsgToUser("Die Material Eigenschaften 'EX', 'SIGYLD' und 'SIGXT' des verwendeten Simulation Materials konnten nicht ausgelesen werden. Bitte prüfen Sie die Eingabeparameter 'E', 'RpN', und 'RmN'.");
                        }
                    }
                }
            }

            //restore faces here
            currCalc.selectedFaces = calc.selectedFaces;
            // Clears the model selection before reselecting, so only the stored faces end up
            // selected. Each Select2 call with Append true adds to that selection.
            pwFKM.SwModel.ClearSelection2(true);
            foreach (Face2 face in currCalc.selectedFaces)
            {
                ((Entity)face).Select2(true, -1);
            }

            // Mode and result caption come from the stored entry, not from currCalc.
            switch (calc.CalcMode)
            {
                case CFKMCalculation.CalcMode_e.STATISCH:
                    // The utilisation is formatted with double.ToString in the current culture.
                    // For example, 87.5 shows as "Max.: 87,5 %" under a German culture, followed
                    // by a second line with the material used for that run.
                    lb_Ergebnis.Caption = "Max.: " + calc.Statisch_Auslastung.ToString() + " %\nMaterial: " + calc.sUsedMaterial;
                    group2.Checked = true;
                    group3.Checked = !group2.Checked;
                    break;
                case CFKMCalculation.CalcMode_e.ERMUEDUNG:
                    lb_Ergebnis.Caption = "Max.: " + calc.Ermuedung_Auslastung.ToString() + " %\nMaterial: " + calc.sUsedMaterial;
                    group3.Checked = true;
                    group2.Checked = !group3.Checked;
                    break;
                case CFKMCalculation.CalcMode_e.BEIDE:
                    // Both results share one line, separated by " || ". The material line uses
                    // calc.sUsedMaterial, which can differ from the current material shown in
                    // tb_Material.
                    lb_Ergebnis.Caption = "Max. Statisch: " + calc.Statisch_Auslastung.ToString() + " % || Max. Ermüdung: " + calc.Ermuedung_Auslastung.ToString() + " %\nMaterial: " + calc.sUsedMaterial;
                    group2.Checked = true;
                    group3.Checked = true;
                    break;
            }


            //general input
            tb_Material.Text = currCalc.sCurrMaterial;
            // From here on, R_pN, R_mN, E and the other general inputs are taken from the stored
            // entry.
            tb_R_pN.Value = calc.generalInput.R_pN;
            tb_R_mN.Value = calc.generalInput.R_mN;
            tb_E.Value = calc.generalInput.E;
            tb_d_eff.Value = calc.generalInput.d_eff;
            tb_d_eff_n.Value = calc.generalInput.d_eff_n;
            tb_a_dm.Value = calc.generalInput.a_dm;
            tb_a_dp.Value = calc.generalInput.a_dp;
            tb_K_A.Value = calc.generalInput.K_A;
            // K_p can be edited only when the stored plastic-spot flag is false, the same rule
            // Show applies through the check box.
            cb_plastischerFleck.Checked = calc.generalInput.bPlastischerFleck;
            ((PropertyManagerPageControl)tb_K_p).Enabled = !calc.generalInput.bPlastischerFleck;
            tb_K_p.Value = calc.generalInput.K_p;

            // The Epsilon_0 rule applied to the stored flags: disabled for steel or for A below
            // 0.06. For example, stored bStahl false with A 0.12 leaves it enabled.
            if (calc.generalInput.bStahl)
            {
                ((PropertyManagerPageControl)tb_Epsilon_0).Enabled = false;
            }
            else if (calc.generalInput.A < 0.06)
            {
                ((PropertyManagerPageControl)tb_Epsilon_0).Enabled = false;
            }
            else
            {
                ((PropertyManagerPageControl)tb_Epsilon_0).Enabled = true;
            }
            tb_Epsilon_0.Value = calc.generalInput.Epsilon_0;

            // The check box states are written after the enable lines above. Those lines use the
            // stored flags directly, so this order does not change the result.
            cb_Gussteil.Checked = calc.generalInput.bGussteil;
            cb_Duktil.Checked = calc.generalInput.bDuktil;
            cb_Surface.Checked = calc.generalInput.bSurface;
            cb_Stahl.Checked = calc.generalInput.bStahl;
            tb_A.Value = calc.generalInput.A;
            tb_j_S.Value = calc.generalInput.j_S;
            tb_q.Value = calc.generalInput.q;
            // The stored temperature flag enables or disables every temperature input on both
            // check tabs.
            cb_useTemperature.Checked = calc.generalInput.bUseTemperature;
            tb_T.Value = calc.generalInput.T;
            tb_t.Value = calc.generalInput.t;
            ((PropertyManagerPageControl)tb_T).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_t).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)cmb_werkstoff_KTmp).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_K_Tm).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_K_Tp).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_K_Ttm).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_K_Ttp).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_C_m).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_C_p).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_a_Tm).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_a_Ttm).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_a_Ttp).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_b_Ttm).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_b_Ttp).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_c_Ttm).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_c_Ttp).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)cmb_werkstoff_K_TD).Enabled = calc.generalInput.bUseTemperature;
            ((PropertyManagerPageControl)tb_a_TD).Enabled = calc.generalInput.bUseTemperature;


            //statischer Festigkeitsnachweis
            tb_j_m.Value = calc.auslastungStatischInput.j_m;
            tb_J_mt.Value = calc.auslastungStatischInput.j_mt;
            tb_J_p.Value = calc.auslastungStatischInput.j_p;
            tb_j_pt.Value = calc.auslastungStatischInput.j_pt;
            //2.1-4
            tb_f_Sigma1.Value = calc.auslastungStatischInput.f_Sigma1;
            // The six casting inputs follow the stored bGussteil; both branches below set the same
            // enable state.
            tb_K_NL1.Value = calc.auslastungStatischInput.K_NL1;
            tb_f_Sigma2.Value = calc.auslastungStatischInput.f_Sigma2;
            tb_K_NL2.Value = calc.auslastungStatischInput.K_NL2;
            tb_f_Sigma3.Value = calc.auslastungStatischInput.f_Sigma3;
            tb_K_NL3.Value = calc.auslastungStatischInput.K_NL3;

            if (calc.generalInput.bGussteil)
            {
                ((PropertyManagerPageControl)tb_j_G).Enabled = calc.generalInput.bGussteil;

                ((PropertyManagerPageControl)tb_f_Sigma1).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_f_Sigma2).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_f_Sigma3).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NL1).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NL2).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NL3).Enabled = calc.generalInput.bGussteil;
            }
            else
            {
                ((PropertyManagerPageControl)tb_j_G).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_f_Sigma1).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_f_Sigma2).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_f_Sigma3).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NL1).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NL2).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NL3).Enabled = calc.generalInput.bGussteil;
            }

            //2.1-6
            cmb_werkstoff_KTmp.CurrentSelection = (short)calc.auslastungStatischInput.iWerkstoff_KTmp;
            // The KTmp combo index is cast from the stored int to short, the combo's index type.
            // The temperature factors and constants follow as stored.
            tb_K_Tm.Value = calc.auslastungStatischInput.K_Tm;
            tb_K_Ttm.Value = calc.auslastungStatischInput.K_Ttm;
            tb_K_Tp.Value = calc.auslastungStatischInput.K_Tp;
            tb_K_Ttp.Value = calc.auslastungStatischInput.K_Ttp;
            tb_C_m.Value = calc.auslastungStatischInput.C_m;
            tb_C_p.Value = calc.auslastungStatischInput.C_p;
            tb_a_Tm.Value = calc.auslastungStatischInput.a_Tm;
            tb_a_Ttm.Value = calc.auslastungStatischInput.a_Ttm;
            tb_a_Ttp.Value = calc.auslastungStatischInput.a_Ttp;
            tb_b_Ttm.Value = calc.auslastungStatischInput.b_Ttm;
            tb_b_Ttp.Value = calc.auslastungStatischInput.b_Ttp;
            tb_c_Ttm.Value = calc.auslastungStatischInput.c_Ttm;
            tb_c_Ttp.Value = calc.auslastungStatischInput.c_Ttp;


            //Ermüdungsfestigkeitsnachweis
            //3.1
            tb_Delta_S.Value = calc.auslastungInput.dDelta_S;
            // The stored indices for strength type and overload case are cast to short and applied
            // directly as item indices.
            cmb_festigkeit.CurrentSelection = (short)calc.auslastungInput.iFestigkeit;
            cmb_Ueberlastfall.CurrentSelection = (short)calc.auslastungInput.iUeberlastfall;
            tb_f_wSigma.Value = calc.auslastungInput.f_wSigma;
            tb_j_F.Value = calc.auslastungInput.j_F;
            // The stored j_G is shown only for castings; for other parts the box shows 1, whatever
            // was stored. K_NLE is enabled by the same flag.
            if (calc.generalInput.bGussteil)
            {
                tb_j_G.Value = calc.auslastungInput.j_G;
                ((PropertyManagerPageControl)tb_j_G).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NLE).Enabled = calc.generalInput.bGussteil;
            }
            else
            {
                tb_j_G.Value = 1;
                ((PropertyManagerPageControl)tb_j_G).Enabled = calc.generalInput.bGussteil;
                ((PropertyManagerPageControl)tb_K_NLE).Enabled = calc.generalInput.bGussteil;
            }
            tb_K_f.Value = calc.auslastungInput.K_f;
            tb_K_V.Value = calc.auslastungInput.K_V;
            tb_K_S.Value = calc.auslastungInput.K_S;
            tb_K_NLE.Value = calc.auslastungInput.K_NLE;
            tb_a_M.Value = calc.auslastungInput.a_M;
            tb_b_M.Value = calc.auslastungInput.b_M;
            tb_R.Value = calc.auslastungInput.R;
            tb_N_quer.Value = calc.auslastungInput.N_quer;
            tb_a_G.Value = calc.auslastungInput.a_G;
            tb_b_G.Value = calc.auslastungInput.b_G;
            tb_a_RSigma.Value = calc.auslastungInput.a_RSigma;
            tb_mNMin.Value = calc.auslastungInput.R_mNMin;
            tb_R_z.Value = calc.auslastungInput.R_z;
            // Polished surfaces disable R_mN_Min and R_z. Their stored values are still written
            // above, so they remain visible but cannot be edited.
            if (calc.generalInput.bSurface)
            {
                ((PropertyManagerPageControl)tb_mNMin).Enabled = false;
                ((PropertyManagerPageControl)tb_R_z).Enabled = false;
            }
            else
            {
                ((PropertyManagerPageControl)tb_mNMin).Enabled = true;
                ((PropertyManagerPageControl)tb_R_z).Enabled = true;
            }
            // Restores the five-item K_TD material index and a_TD. Both controls were already
            // enabled or disabled by the temperature flag earlier in this method.
            cmb_werkstoff_K_TD.CurrentSelection = (short)calc.auslastungInput.iWerkstoff_K_TD;
            tb_a_TD.Value = calc.auslastungInput.a_TD;


        }
    }

}
