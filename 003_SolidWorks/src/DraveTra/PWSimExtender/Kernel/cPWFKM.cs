/*
 * Runs a stress evaluation on the active SOLIDWORKS Simulation study for a CFKMCalculation.
 * Construction sets up the DalviMex helper and a silent license check, and InitCosmos binds the
 * study's solid, material, mesh and results objects into fields. Main then runs its stages one
 * after another behind modal progress dialogs: it collects surface elements and nodes with
 * normals, reads stress tensors and per-node stress blocks, and groups nodes into elements in
 * ProcessStep3. For fatigue runs it then pairs surface nodes with solid nodes at distance
 * dDelta_S. Finally it hands the elements to the static and/or fatigue calculation and shows
 * imported result plots and a summary. InitCosmos must have succeeded, cFKMCalc must be set and
 * bInitialized must be true before Main does any work.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Xml;
using DalviMex;
using DalviMex.Interface;
using SolidWorks.Interop.cosworks;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;

namespace DraveTra.PWSimExtender.Kernel
{
    public class cPWFKM
    {
        /// <summary>
        /// Passed unchanged as the first argument to every GetPropertyByName call in
        /// GetDefaultProperties.
        /// </summary>
        private const int MaterialPropertyOption = 3;

        /// <summary>
        /// Starts as CONSOLE; the constructor shows InitClass errors to the user only when this is
        /// USERINTERFACE.
        /// </summary>
        private VisibilityMode _visibilityMode = VisibilityMode.CONSOLE;
        /// <summary>
        /// Created in InitClass; every license, version and data-path query in this class goes
        /// through it, so InitClass must have run before any of them.
        /// </summary>
        private IDalviMex m_DraveTraLib;


        private SldWorks swApp;
        private SwAddin userAddin;
        /// <summary>
        /// Written by the silent check in InitClass, the interactive check in
        /// InitAndCheckValidLicense and ShowInfoLicenseForm; IsLicensed only reads it.
        /// </summary>
        private bool lic_valid;
        public SldWorks SwApp
        {
            get
            {
                return this.swApp;
            }
            set
            {
                this.swApp = value;
            }
        }
        /// <summary>
        /// Read anew on each access, so it follows whichever document is active at that moment, not
        /// necessarily the one InitCosmos bound.
        /// </summary>
        public ModelDoc2 SwModel
        {
            get
            {
                return this.SwApp.ActiveDoc;
            }
        }
        public SwAddin UserAddin
        {
            get
            {
                return this.userAddin;
            }
        }
        public cPWFKM.VisibilityMode Mode
        {
            get
            {
                return this._visibilityMode;
            }
            set
            {
                this._visibilityMode = value;
            }
        }
        public IDalviMex DraveTraLib
        {
            get
            {
                return this.m_DraveTraLib;
            }
        }
        public bool IsLicensed
        {
            get
            {
                return this.lic_valid;
            }
        }
        /// <summary>
        /// Overwritten by each mesh query (whole-mesh element list, surface nodes and normals,
        /// solid node list) with that call's return value.
        /// </summary>
        private long lMeshQueryResult = -1L;
        /// <summary>
        /// Must be assigned and bInitialized set to true from outside before Main runs; Main
        /// returns at once if either condition fails.
        /// </summary>
        public CFKMCalculation cFKMCalc;
        public bool bInitialized = false;
        /// <summary>
        /// Instance-wide maps filled by AddNode with the first CNode seen for each node id; both
        /// are passed to FindNearestNodeForSurfaceNode in step 4 and persist across Main runs.
        /// </summary>
        private ConcurrentDictionary<long, CNode> dictSurfaceNodes = new ConcurrentDictionary<long, CNode>();
        private ConcurrentDictionary<long, CNode> dictInteriorNodes = new ConcurrentDictionary<long, CNode>();
        /// <summary>
        /// Main appends the current calculation object here at the start of every run that passes
        /// its two guards.
        /// </summary>
        public ArrayList arrLastCalculations = new ArrayList();


        /// <summary>
        /// Held as dynamic so InitCosmos can read the add-in's members late-bound; the typed
        /// property converts it to ICosmosWorks at run time when read.
        /// </summary>
        private dynamic cwApp;
        public ICosmosWorks CwApp
        {
            get
            {
                return this.cwApp;
            }
            set
            {
                this.cwApp = value;
            }
        }
        /// <summary>
        /// Late-bound so InitCosmos can read its CosmosWorks member without a typed cast.
        /// </summary>
        private dynamic cwAddinCallback;
        public ICwAddincallback CwAddinCallback
        {
            get
            {
                return this.cwAddinCallback;
            }
            set
            {
                this.cwAddinCallback = value;
            }
        }

        private ICWModelDoc cwModel;
        public ICWModelDoc CwModel
        {
            get
            {
                return this.cwModel;
            }
            set
            {
                this.cwModel = value;
            }
        }

        private ICWStudyManager cwStudyMgr;
        public ICWStudyManager CwStudyMgr
        {
            get
            {
                return this.cwStudyMgr;
            }
            set
            {
                this.cwStudyMgr = value;
            }
        }

        private ICWStudy cwStudy;
        public ICWStudy CwStudy
        {
            get
            {
                return this.cwStudy;
            }
            set
            {
                this.cwStudy = value;
            }
        }

        private ICWMesh cwMesh;
        public ICWMesh CwMesh
        {
            get
            {
                return this.cwMesh;
            }
            set
            {
                this.cwMesh = value;
            }
        }

        private ICWResults cwResults;
        public ICWResults CwResults
        {
            get
            {
                return this.cwResults;
            }
            set
            {
                this.cwResults = value;
            }
        }

        /// <summary>
        /// Solid manager, first component, that component's first body and the body's material, all
        /// bound by InitCosmos; the material feeds GetDefaultProperties.
        /// </summary>
        private ICWSolidManager cwSolidMgr;
        private ICWSolidComponent cwSolidComponent;
        private ICWSolidBody cwSolidBody;
        private ICWMaterial cwMat;
        public ICWMaterial CwMaterial
        {
            get
            {
                return this.cwMat;
            }
            set
            {
                this.cwMat = value;
            }
        }

        /// <summary>
        /// Element list given to GetStressTensorValuesForAllNodesOfElement: either the whole mesh's
        /// element list or the element entries gathered from the selected faces in Main.
        /// </summary>
        private object elementsSurface;
        /// <summary>
        /// Raw out-values of GetSurfaceNodesAndNormals: node ids, a count of normals per node, and
        /// one flat x, y, z run of all normals in the same node order.
        /// </summary>
        private object nodesSurface;
        private object nodesSurface_NumNormals;
        private object nodesSurface_NormalVecs;

        /// <summary>
        /// Node id mapped to that node's normal vectors, built from the three fields above; AddNode
        /// uses membership here to decide whether a node is a surface node or an interior node.
        /// </summary>
        private ConcurrentDictionary<long, object[]> dictSurfaceNodesWithCorrespondingNormalVectors;

        /// <summary>
        /// Only stores the SOLIDWORKS handles and runs InitClass; the Simulation objects are not
        /// bound here, so InitCosmos must be called before Main.
        /// </summary>
        public cPWFKM(SldWorks swxapp, SwAddin swAddin = null)
        {
            this.SwApp = swxapp;
            this.userAddin = swAddin;
            if (this.Mode == VisibilityMode.USERINTERFACE)
                this.DraveTraLib.ChangeCurrentLanguage();
            // InitClass reports problems through this string; it is shown to the user only in
            // USERINTERFACE mode and otherwise dropped.
            string sError = "";
            this.InitClass(out sError);
            if (!string.IsNullOrEmpty(sError) && this.Mode == VisibilityMode.USERINTERFACE)
                this.SwApp.SendMsgToUser(sError);
        }

        /// <summary>
        /// Builds product id, version and name strings from the executing assembly, creates the
        /// DalviMex helper with them and runs a silent license check. An expired beta throws; every
        /// other path returns true, and license problems appear only in sError.
        /// </summary>
        public bool InitClass(out string sError)
        {
            sError = "";
            var attribute                           = (AssemblyInformationalVersionAttribute)Assembly.GetExecutingAssembly().GetCustomAttributes(typeof(AssemblyInformationalVersionAttribute), false).FirstOrDefault();
            string sAssemblyInformationalVersion    = attribute != null ? attribute.InformationalVersion : "";
            string product_id                       = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + "_" + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.Major.ToString();
            string prod_version                     = sAssemblyInformationalVersion.Contains("BETA") ? sAssemblyInformationalVersion : System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
            string prod_name                        = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + " v" + prod_version;
            // Any UI culture other than en-US selects German, so both de-DE and en-GB give true.
            bool lang_use_german                    = (System.Threading.Thread.CurrentThread.CurrentUICulture.Name != "en-US") ? true : false;
            // Help file path beside the assembly, named after the assembly with the suffix
            // _Hilfe.pdf.
            string prod_pdfhelp                     = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) + $"\\\\{System.Reflection.Assembly.GetExecutingAssembly().GetName().Name}" + ((lang_use_german) ? "_Hilfe.pdf" : "_Hilfe.pdf");
            this.m_DraveTraLib = new cDalviMex(this.SwApp, lang_use_german, product_id, prod_version, prod_name, prod_pdfhelp);

            if (this.m_DraveTraLib == null)
                sError = "DalviMex konnte nicht initialisiert werden.";
            bool beta_ended = false;
            // An ended beta stops construction with an exception rather than an error string, so
            // callers of the constructor see it as a throw.
            if (this.m_DraveTraLib.IsBetaVersion(out beta_ended) && beta_ended)
                throw new Exception($"{prod_name}\nDiese Beta-Version ist abgelaufen.\nDas Programm wird beendet.");
            string errmessage = "";
            // The silent check stores validity without prompting; any message it returns replaces
            // sError, prefixed with assembly name and version.
            this.lic_valid = this.m_DraveTraLib.CheckForLicenseSilent(ref errmessage);
            if (!string.IsNullOrEmpty(errmessage))
                sError = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + " " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() + ": " + errmessage;
            return true;
        }

        /// <summary>
        /// CWAddIn muss aktiviert sein -> Initialisiert dann die CWApp Referenz
        /// </summary>
        public bool InitCosmos()
        {
            // The add-in ProgID suffix is the SOLIDWORKS year from DalviMex minus 2007, e.g. 2021
            // gives "CosmosWorks.CosmosWorks.14"; a missing add-in ends with a message and false.
            int version = this.m_DraveTraLib.GetSWXVersion();
            this.cwAddinCallback = this.swApp.GetAddInObject("CosmosWorks.CosmosWorks." + (version - 2007).ToString());
            if (this.cwAddinCallback == null)
            {
                this.SwApp.SendMsgToUser("Die SOLIDWORKS Simulation (" + version + ") Zusatzanwendung ist nicht aktiv.");
                return false;
            }
            this.cwApp = this.cwAddinCallback.CosmosWorks;
            if (this.cwApp == null)
            {
                this.SwApp.SendMsgToUser("Die SOLIDWORKS Simulation Zusatzanwendung ist nicht aktiv.");
                return false;
            }
            // From here each step binds one Simulation object in turn (active document, study
            // manager, active study, solid manager) and stops with a user message and false at the
            // first one that is null.
            this.cwModel = this.cwApp.ActiveDoc;
            if (this.cwModel == null)
            {
                this.SwApp.SendMsgToUser("Bitte öffnen Sie zunächst ein Dokument um eine Berechnung durchzuführen.");
                return false;
            }


            this.cwStudyMgr = this.cwModel.StudyManager as ICWStudyManager;
            if (this.cwStudyMgr == null)
            {
                this.SwApp.SendMsgToUser("[ERR] StudyManager konnte nicht initialisiert werden.");
                return false;
            }

            int iStudyIndex = this.cwStudyMgr.ActiveStudy;
            this.cwStudy = this.cwStudyMgr.GetStudy(iStudyIndex);
            if (this.cwStudy == null)
            {
                this.SwApp.SendMsgToUser("Es konnte keine aktive Studie gefunden werden.");
                return false;
            }

            this.cwSolidMgr = this.cwStudy.SolidManager;
            if (this.cwSolidMgr == null)
            {
                this.swApp.SendMsgToUser("[ERR] SolidManager konnte nicht initialisiert werden.");
                return false;
            }

            int iError = 0;
            int iCompCount = this.cwSolidMgr.ComponentCount;
            // Only the component at index 0 and, below, its body at index 0 are bound; their
            // material is what GetDefaultProperties later reads.
            this.cwSolidComponent = this.cwSolidMgr.GetComponentAt(0, out iError) as ICWSolidComponent;
            if (this.cwSolidComponent == null)
            {
                this.swApp.SendMsgToUser("[ERR] SolidComponent konnte nicht initialisiert werden.");
                return false;
            }
            string strCompName = this.cwSolidComponent.ComponentName;

            this.cwSolidBody = this.cwSolidComponent.GetSolidBodyAt(0, out iError) as ICWSolidBody;
            string strSldBodyName = this.cwSolidBody.SolidBodyName;
            this.cwMat = this.cwSolidBody.GetSolidBodyMaterial() as ICWMaterial;
            string strMatName = this.cwMat.MaterialName;

            // A study without a mesh ends initialisation, because Main reads elements, nodes and
            // normals from cwMesh.
            this.cwMesh = this.cwStudy.Mesh as ICWMesh;
            if (this.cwMesh == null)
            {
                this.swApp.SendMsgToUser("Es wurde kein Netz erzeugt.");
                return false;
            }

            // Without results, the user may run the analysis now; answering No, a nonzero
            // RunAnalysis code or still-missing results all end with false.
            this.cwResults = this.cwStudy.Results as ICWResults;
            if (this.cwResults == null)
            {
                string s     = "Es konnte kein Ergebnis der Studie " + this.cwStudy.Name + " gefunden werden.\n\nMöchten Sie jetzt die Berechnung dieser Studie durchführen?";
                int    state = swApp.SendMsgToUser2(s, (int)swMessageBoxIcon_e.swMbQuestion, (int)swMessageBoxBtn_e.swMbYesNo);
                if (state == (int)swMessageBoxResult_e.swMbHitYes)
                {
                    iError        = this.cwStudy.RunAnalysis();
                    this.cwResults = this.cwStudy.Results as ICWResults;
                    if (iError != 0 || this.cwResults == null)
                    {
                        this.SwApp.SendMsgToUser("Berechnung konnte nicht erfolgreich durchgeführt werden. Error-Nummer: " + iError);
                        return false;
                    }
                }
                else
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Once a license is known to be valid, returns true without a new check; otherwise runs
        /// the interactive CheckForLicense, stores its outcome and reports any message in sError.
        /// </summary>
        public bool InitAndCheckValidLicense(out string sError)
        {
            sError = "";
            if (this.IsLicensed)
                return this.lic_valid;
            string errmessage = "";
            this.lic_valid = this.m_DraveTraLib.CheckForLicense(ref errmessage);
            if (!string.IsNullOrEmpty(errmessage))
                sError = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name + " " + System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString() + ": " + errmessage;
            return this.IsLicensed;
        }

        public void ShowInfoLicenseForm(ref string err_msg)
        {
            // The form's return value becomes the new license state, even if that turns a valid
            // state into an invalid one.
            this.lic_valid = this.DraveTraLib.ShowLicenseForm(ref err_msg);
        }

        /// <summary>
        /// Each stage runs on a FormProgress background worker while its modal dialog blocks this
        /// thread, so stages execute strictly in order and pass data through captured locals and
        /// the shared fields. bCancelled, set by any stage, ends the run after its dialog closes.
        /// </summary>
        public void Main()
        {
            if (this.cFKMCalc == null)
                return;
            if (!this.bInitialized)
                return;
            // Recorded before any work, so a run that is later cancelled or fails is still listed.
            arrLastCalculations.Add(cFKMCalc);

            Stopwatch sw = new Stopwatch();
            sw.Start();

            object[] tensorValuesSurfaceElements = null;
            object[] stressValuesForAllNodes = null;
            bool bCancelled = false;
            FormProgress progress = new FormProgress();
            progress.TopMost = false;
            progress.Text = "Initialisierung";
            progress.progressBar1.Style = ProgressBarStyle.Marquee;
            progress.status.Visible = false;
            progress.bw.DoWork += delegate (object sender, DoWorkEventArgs e)
            {
                try
                {
                    if (cFKMCalc.selectedFaces.Count > 0)
                    { // Wenn Oberflächen selektiert worden sind
                        object[] allElements = new object[0];
                        long counter = 0;
                        foreach (Face2 f in cFKMCalc.selectedFaces)
                        {
                            int faceElementCount;
                            // The mesh returns one flat array per face; the loop below steps
                            // through it in blocks of 16 and keeps the first entry of each block,
                            // so a face returning 32 entries adds two elements.
                            object[] elementsOfFace = (object[])cwMesh.GetElementDataFromEntity(f, out faceElementCount);
                            // The array grows by the reported element count before copying, so
                            // counter stays in range as long as that count matches the number of
                            // 16-entry blocks.
                            Array.Resize(ref allElements, allElements.Length + faceElementCount);

                            for (int j = 0; j < elementsOfFace.Length; j += 16)
                            {
                                allElements[counter] = elementsOfFace[j];
                                counter++;
                            }
                        }
                        this.elementsSurface = allElements;
                    }
                    else // Wenn nichts selektiert worden ist -> gesamtem Netz
                        this.GetSolidElementList();
                    // Dialog text is changed through Invoke because this delegate runs on the
                    // worker thread, not the thread that owns the form.
                    progress.Invoke((MethodInvoker) delegate { progress.Text = "Initialisierung - SW GetSurfaceNodesAndNormals"; });
                    this.GetSurfaceNodesAndNormals();
                    // Any of the three surface outputs coming back as DBNull means no surface
                    // nodes or normals exist, and the run stops before the stress steps.
                    if (this.nodesSurface == DBNull.Value || this.nodesSurface_NumNormals == DBNull.Value || this.nodesSurface_NormalVecs == DBNull.Value)
                    {
                        this.swApp.SendMsgToUser("Auf der Oberfläche des aktuellen Netzes konnten keine Knoten (und Normal Vektoren) ermittelt werden.");
                        bCancelled = true;
                        return;
                    }
                    // Needs the three surface fields just filled; the resulting map is what
                    // AddNode uses to classify nodes in step 3.
                    this.GetNodesWithCorrespondingNormalVectors();
                    // A failed tensor read shows a message and ends the run.
                    if (!this.GetStressTensorValuesForAllNodesOfElement(out tensorValuesSurfaceElements))
                    {
                        this.SwApp.SendMsgToUser("Error getting stress tensor values");
                        bCancelled = true;
                        return;
                    }

                    int iError = -1;
                    progress.Invoke((MethodInvoker) delegate { progress.Text = "Initialisierung - SW GetStress"; });
                    // Stress for all nodes comes back as one flat array that step 2 reads in
                    // blocks of 12; the first entry of each block is the node id and entries 7 to
                    // 10 are read by AddNode as S_1, S_2, S_3 and S_Mises.
                    stressValuesForAllNodes = (object[])this.cwResults.GetStress(0, 1, null, (int)swsStrengthUnit_e.swsStrengthUnitNewtonPerSquareMillimeter, out iError);
                    // Cancellation is checked only once the SOLIDWORKS calls above have returned,
                    // not during them.
                    if (progress.bw.CancellationPending)
                    {
                        bCancelled = true;
                        e.Cancel = true;
                        e.Result = false;
                        return;
                    }
                    
                }
                catch (Exception ex)
                {
                    progress.Errors.Add("=> Initialisierung\n" + ex.Message);
                    bCancelled = true;
                }
                // Result is set to true even after an exception; the errors are collected in
                // progress.Errors and shown when the dialog closes.
                e.Result = true;
            };

            // Blocks until the dialog closes; bCancelled is read only after that.
            progress.ShowDialog();
            progress.Dispose();
            progress = null;
            // A cancel or a failed initialisation ends the run here.
            if (bCancelled) return;

            // Keyed by the node id's string form; AddNode rebuilds the same key with
            // long.ToString() to find a node's block.
            ConcurrentDictionary<string, object[]> dictStressValues = new ConcurrentDictionary<string, object[]>();
            progress = new FormProgress();
            progress.TopMost = false;
            progress.Text = "Zuordnung der Belastungswerte";
           
            progress.bw.DoWork += delegate (object sender, DoWorkEventArgs e)
            {
                // Node number is i / 12; e.g. with 1200 entries there are 100 nodes, and at i =
                // 600 the percentage is 50 / 100 * 100 = 50.
                for (int i = 0; i < stressValuesForAllNodes.Length; i += 12)
                {
                    try
                    {
                        int percentage = Convert.ToInt16(((i / 12) / ((double)stressValuesForAllNodes.Length / 12)) * 100);
                        progress.status.Invoke((MethodInvoker) delegate {
                            progress.status.Text = "Knoten " + (i / 12) + " / " + stressValuesForAllNodes.Length / 12 + "   ( " + percentage + "% )";
                        });
                        string node_id_stress_string          = stressValuesForAllNodes[i].ToString();
                        // Copies the 12 entries of this block into their own array, which becomes
                        // the dictionary value.
                        object[] nodeStressBlock = new object[12] { stressValuesForAllNodes[  i], stressValuesForAllNodes[  i+1], stressValuesForAllNodes[  i+2], stressValuesForAllNodes[  i+3],
                                                          stressValuesForAllNodes[i+4], stressValuesForAllNodes[i+5], stressValuesForAllNodes[i+6], stressValuesForAllNodes[i+7],
                                                          stressValuesForAllNodes[i+8], stressValuesForAllNodes[i+9], stressValuesForAllNodes[i+10], stressValuesForAllNodes[i+11] };
                        // TryAdd keeps the first block for a node id; a repeated id is skipped
                        // without an error.
                        dictStressValues.TryAdd(node_id_stress_string, nodeStressBlock);
                        progress.bw.ReportProgress(percentage);
                        if (progress.bw.CancellationPending)
                        {
                            bCancelled = true;
                            e.Cancel = true;
                            e.Result = false;
                            return;
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failing block is logged with its offset i and the loop continues with
                        // the next block.
                        progress.Errors.Add("=> Schritt 2: " + i + "\n" + ex.Message);
                    }
                }
                e.Result = true;
            };
            
            progress.ShowDialog();
            progress.Dispose();
            progress = null;
            if (bCancelled) return;

            /*
            * STEP 3
            * Ermittle alle Knoten je Element mit Belastungswerten von der Oberfläche des Elements
            */
            ConcurrentDictionary<long, CElement> elements = new ConcurrentDictionary<long, CElement>();
            // Both are replaced by the out values of ProcessStep3.
            ConcurrentDictionary<long, CNode> solidNodes  = new ConcurrentDictionary<long, CNode>();
            // The progress object passed in is replaced inside ProcessStep3; cancelling there sets
            // bCancelled here.
            this.ProcessStep3(tensorValuesSurfaceElements, dictStressValues, progress, out elements, out solidNodes, ref bCancelled);
            if (bCancelled) return;

            /*
            * STEP 4
            * Ermittle für jeden Surface-Knoten den nähesten Solid-Knoten - Delta_S
            */
            if (cFKMCalc.CalcMode == CFKMCalculation.CalcMode_e.ERMUEDUNG || cFKMCalc.CalcMode == CFKMCalculation.CalcMode_e.BEIDE)
            {
                // Filled by GetSolidNodeList with dDelta_S as first argument, then passed to every
                // element's nearest-node search in the next dialog.
                object nodesSolid         = null;
                progress = new FormProgress();
                progress.TopMost = false;
                progress.Text = "Knotenliste abfragen - SW GetSolidNodeList";
                progress.progressBar1.Style = ProgressBarStyle.Marquee;
                progress.bw.DoWork += delegate (object sender, DoWorkEventArgs e)
                {
                    this.lMeshQueryResult = this.cwMesh.GetSolidNodeList(this.cFKMCalc.auslastungInput.dDelta_S, 0, out nodesSolid);
                    e.Result = true;
                };
                progress.ShowDialog();
                progress.Dispose();
                progress = null;
                // Counts finished elements; it changes only inside countLock so that text, count
                // and percentage stay consistent across parallel iterations.
                long lCounter = 0;
                progress = new FormProgress();
                progress.TopMost = false;
                progress.Text = "Naheliegensten Knoten jedes Oberflächen-Knotens finden (mit Abstand Delta_S)";
                progress.bw.DoWork += delegate (object sender, DoWorkEventArgs e)
                {
                    object countLock = new object();
                    Parallel.For(0, elements.Count, (int i) =>
                    {
                        try
                        {
                            // Each index picks one element pair through ElementAt and runs its
                            // nearest-node search with the shared node maps and stress blocks.
                            var pair = elements.ElementAt(i);
                            var id = pair.Key;
                            var elem = pair.Value;
                            elem.FindNearestNodeForSurfaceNode(this.cwMesh, this.cFKMCalc.auslastungInput.dDelta_S,
                                                                nodesSolid, solidNodes, this.dictSurfaceNodes,
                                                                this.dictInteriorNodes, dictStressValues, this.SwModel);
                            // Returning here ends only the current iteration; other iterations
                            // keep running until they finish or also see the flag.
                            if (progress.bw.CancellationPending)
                            {
                                bCancelled = true;
                                e.Cancel = true;
                                e.Result = false;
                                return;
                            }
                            lock (countLock)
                            {
                                // E.g. with 200 elements and 50 already counted, the percentage is
                                // 50 / 200 * 100 = 25.
                                int percentage = Convert.ToInt16(lCounter / (double)elements.Count * 100);
                                progress.status.Invoke((MethodInvoker) delegate {
                                    progress.status.Text = "Elemente " + lCounter + " / " + elements.Count + "   ( " + percentage + "% )";
                                });
                                lCounter++;
                                progress.bw.ReportProgress(percentage);
                            }
                        }
                        catch (Exception ex)
                        {
                            // An error in one element is logged with its index and does not stop
                            // the other iterations.
                            progress.Errors.Add("Schritt 4: " + i + "\n" + ex.Message);
                        }
                    });
                    e.Result = true;
                };
                progress.ShowDialog();
                progress.Dispose();
                progress = null;
            }
            if (bCancelled) return;
            /*
            * STEP 5
            * Ermittle den Vergleichswert des Vonmises Stresses über die vorhandenen Hauptnormalspannungen
            * dictSolidNodes: Elements-> Faces -> Solid Nodes
            */
            ConcurrentDictionary<long, CNode> dictSolidNodes = new ConcurrentDictionary<long, CNode>();
            // Both calculations work on the same elements map and BEIDE runs the static one first;
            // a false from either ends Main with no plot and no summary.
            switch (cFKMCalc.CalcMode)
            {
                case CFKMCalculation.CalcMode_e.STATISCH:
                    if (!this.cFKMCalc.CalcStatisch(elements)) return;
                    break;
                case CFKMCalculation.CalcMode_e.ERMUEDUNG:
                    if (!this.cFKMCalc.CalcErmuedung(elements)) return;
                    break;
                case CFKMCalculation.CalcMode_e.BEIDE:
                    if (!this.cFKMCalc.CalcStatisch(elements)) return;
                    if (!this.cFKMCalc.CalcErmuedung(elements)) return;
                    break;
            }           

            string sPfad = "";
            // Result CSVs are read from a Results folder under the data path returned for
            // PWSimExtender, one file named after each calculation plus ".csv".
            m_DraveTraLib.GetDataPath2("PWSimExtender", out sPfad);
            int iPlotError = -1;
            // Imported result plots are created only on SOLIDWORKS 2018 or later; older versions
            // still get the summary window but no plot.
            if (this.GetSWXVersion(this.SwApp) >= 2018)
            {
                switch (this.cFKMCalc.CalcMode)
                {
                    case CFKMCalculation.CalcMode_e.STATISCH:
                        // Both branches create a new imported plot and replace the stored
                        // reference, whether or not one existed before.
                        if (this.cFKMCalc.cwStatischResultPlot == null)
                            this.cFKMCalc.cwStatischResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameStatisch + ".csv"), (this.cFKMCalc.NameStatisch) ?? "", false, out iPlotError);
                        else
                            this.cFKMCalc.cwStatischResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameStatisch + ".csv"), (this.cFKMCalc.NameStatisch) ?? "", false, out iPlotError);
                        break;
                    case CFKMCalculation.CalcMode_e.ERMUEDUNG:
                        if (this.cFKMCalc.cwErmuedungResultPlot == null)
                            this.cFKMCalc.cwErmuedungResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameErmuedung + ".csv"), (this.cFKMCalc.NameErmuedung) ?? "", false, out iPlotError);
                        else
                            this.cFKMCalc.cwErmuedungResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameErmuedung + ".csv"), (this.cFKMCalc.NameErmuedung) ?? "", false, out iPlotError);
                        break;
                    case CFKMCalculation.CalcMode_e.BEIDE:
                        if (this.cFKMCalc.cwStatischResultPlot == null)
                            this.cFKMCalc.cwStatischResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameStatisch + ".csv"), (this.cFKMCalc.NameStatisch) ?? "", false, out iPlotError);
                        else
                            this.cFKMCalc.cwStatischResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameStatisch + ".csv"), (this.cFKMCalc.NameStatisch) ?? "", false, out iPlotError);
                        if (this.cFKMCalc.cwErmuedungResultPlot == null)
                            this.cFKMCalc.cwErmuedungResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameErmuedung + ".csv"), (this.cFKMCalc.NameErmuedung) ?? "", false, out iPlotError);
                        else
                            this.cFKMCalc.cwErmuedungResultPlot = cwStudy.CreateImportedResultsPlot(Path.Combine(sPfad, "Results", this.cFKMCalc.NameErmuedung + ".csv"), (this.cFKMCalc.NameErmuedung) ?? "", false, out iPlotError);
                        break;
                }
                
            }
            // Elapsed time covers everything from the start of Main through plot creation,
            // including time spent waiting in the dialogs.
            sw.Stop();

            // The summary window is shown before the result check below, so it stays open even
            // when a message reports that no node has a load above zero.
            formCalcProgress cp = new formCalcProgress();
            cp.Show();
            cp.TopMost = true;
            cp.SetButtonEnabled = true;

            switch (this.cFKMCalc.CalcMode)
            {
                case CFKMCalculation.CalcMode_e.STATISCH:
                    // A null result node ends the run with a message and leaves the summary fields
                    // unset.
                    if (this.cFKMCalc.Statisch_NodeAuslastung == null)
                    {
                        this.SwApp.SendMsgToUser("Es wurde keine Node mit einer Auslastung >0 ermittelt.");
                        return;
                    }
                    cp.Time = "Vergangene Zeit: " + sw.Elapsed.ToString(@"hh\:mm\:ss");
                    cp.Auslastung = "Auslastung: " + this.cFKMCalc.Statisch_Auslastung + " %";
                    // Coordinates are scaled by 1000 and rounded to two decimals, e.g. 0.0123456
                    // is shown as 12.35.
                    cp.Koordinaten = "An Node  X: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[0] * 1000, 2)
                                 + "  Y: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[1] * 1000, 2)
                                 + "  Z: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[2] * 1000, 2);
                    break;
                case CFKMCalculation.CalcMode_e.ERMUEDUNG:
                    if (this.cFKMCalc.Ermuedung_NodeAuslastung == null)
                    {
                        this.SwApp.SendMsgToUser("Es wurde keine Node mit einer Auslastung >0 ermittelt.");
                        return;
                    }
                    cp.Time = "Vergangene Zeit: " + sw.Elapsed.ToString(@"hh\:mm\:ss");
                    cp.Auslastung = "Auslastung: " + this.cFKMCalc.Ermuedung_Auslastung + " %";
                    cp.Koordinaten = "An Node  X: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[0] * 1000, 2)
                                     + "  Y: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[1] * 1000, 2)
                                     + "  Z: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[2] * 1000, 2);
                    break;
                case CFKMCalculation.CalcMode_e.BEIDE:
                    // Each missing result gets its own message; if both are missing nothing is
                    // written to the summary. When both exist, the node coordinates move into the
                    // Auslastung text and Koordinaten is left empty.
                    bool statOK = true;
                    bool ermuedOK = true;
                    if (this.cFKMCalc.Statisch_NodeAuslastung == null) {
                        statOK = false;
                        this.SwApp.SendMsgToUser("[Statisch] Es wurde keine Node mit einer Auslastung >0 ermittelt."); }
                    if (this.cFKMCalc.Ermuedung_NodeAuslastung == null) {
                        ermuedOK = false;
                        this.SwApp.SendMsgToUser("[Ermüdung] Es wurde keine Node mit einer Auslastung >0 ermittelt."); }
                    if (statOK || ermuedOK)
                    {
                        cp.Time = "Vergangene Zeit: " + sw.Elapsed.ToString(@"hh\:mm\:ss");
                        if (statOK && ermuedOK)
                        {
                            cp.Auslastung = "Auslastung Statisch: " + this.cFKMCalc.Statisch_Auslastung + " % - An Node  X: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[0] * 1000, 2)
                                                                                                           + "  Y: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[1] * 1000, 2)
                                                                                                           + "  Z: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[2] * 1000, 2) + "\n"
                                                                                                           + "Auslastung Ermüdung: " + this.cFKMCalc.Ermuedung_Auslastung + " % " + "\t\t-  An Node  X: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[0] * 1000, 2)
                                                                                                           + "  Y: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[1] * 1000, 2)
                                                                                                           + "  Z: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[2] * 1000, 2);
                            cp.Koordinaten = "";
                        }
                        else if(statOK) { 
                            cp.Auslastung = "Auslastung Statisch: " + this.cFKMCalc.Statisch_Auslastung + " %";
                            cp.Koordinaten = "An Node  X: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[0] * 1000, 2)
                                                                                                     + "  Y: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[1] * 1000, 2)
                                                                                                     + "  Z: " + Math.Round(this.cFKMCalc.Statisch_NodeAuslastung.Coords[2] * 1000, 2);
                        } else if (ermuedOK){
                            cp.Auslastung = "Auslastung Ermüdung: " + this.cFKMCalc.Ermuedung_Auslastung + " %";
                            cp.Koordinaten = "An Node  X: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[0] * 1000, 2)
                                                                                                     + "  Y: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[1] * 1000, 2)
                                                                                                     + "  Z: " + Math.Round(this.cFKMCalc.Ermuedung_NodeAuslastung.Coords[2] * 1000, 2);
                        }
                    }
                    break;
            }
        }



        /// <summary>
        /// Groups every row of the tensor array into CElement objects by element id, creating each
        /// node through AddNode and collecting every node in solidNodes. The rows are processed in
        /// a Parallel.For inside a Task inside the dialog's worker. The maps and the cancel state
        /// are handed back through out and ref once the dialog closes, and the progress argument is
        /// replaced by a new dialog at once.
        /// </summary>
        public void ProcessStep3(object[] tensorValuesSurfaceElements, ConcurrentDictionary<string, object[]> dictStressValues, FormProgress progress, out ConcurrentDictionary<long, CElement> elements_out, out ConcurrentDictionary<long, CNode> solidNodes_out, ref bool bCancelled)
        {
            // A ref parameter cannot be captured by the lambdas below, so cancellation is tracked
            // in this local and copied to bCancelled after the dialog closes.
            bool bStepCancelled = false;
            ConcurrentDictionary<long, CElement> elements = new ConcurrentDictionary<long, CElement>();
            ConcurrentDictionary<long, CNode> solidNodes  = new ConcurrentDictionary<long, CNode>();
            long lCounter                                 = 0;
            Stopwatch sw                                  = new Stopwatch();
            sw.Start();
            progress = new FormProgress();
            progress.TopMost = false;
            progress.Text = "Zuordnung aller Knoten zu einem Element";
            progress.bw.DoWork += delegate (object sender, DoWorkEventArgs e)
            {
                object countLock = new object();
                // The parallel loop runs in its own Task that the worker waits on, so the worker
                // thread stays blocked until all iterations finish or the loop stops.
                Task task = new Task(() =>
                {
                    Parallel.For(0, tensorValuesSurfaceElements.Length, (int i, ParallelLoopState state) =>
                    {
                        // Each row holds the element id at index 0, the mesh type code at index 1,
                        // the node id at index 2 and six tensor values at indices 3 to 8, as read
                        // by AddNode.
                        object[] tensorValuesSurfaceElement = (object[])tensorValuesSurfaceElements[i];
                        try
                        {
                            var id = Convert.ToInt64(tensorValuesSurfaceElement[0]);

                            // ContainsKey followed by a separate add is not atomic; two threads
                            // seeing a new id at once both build a CElement, and only one TryAdd
                            // wins, so the other one hands its nodes to the winner.
                            if (elements.ContainsKey(id))
                            { // add stress values for surface node
                                ConcurrentDictionary<long, CNode> surfaceNodes  = elements[id].SurfaceNodes;
                                ConcurrentDictionary<long, CNode> interiorNodes = elements[id].InteriorNodes;
                                CNode addedNode = this.AddNode(tensorValuesSurfaceElement, this.dictSurfaceNodesWithCorrespondingNormalVectors, this.nodesSurface_NumNormals, this.nodesSurface_NormalVecs, dictStressValues, ref surfaceNodes, ref interiorNodes);
                                // A node index already in solidNodes keeps its first CNode, while
                                // each element still gets its own entry in its own node maps.
                                if(!solidNodes.ContainsKey(addedNode.NodeIndex))
                                    solidNodes.TryAdd(addedNode.NodeIndex, addedNode);
                            }
                            else
                            {
                                CElement.MeshTypes_e meshtype;
                                // Mesh type code 0 maps to top shell faces, 1 to bottom shell
                                // faces, and -1 or any other value to a solid mesh.
                                switch ((int)tensorValuesSurfaceElement[1])
                                {
                                    case  0: meshtype = CElement.MeshTypes_e.SHELL_MESH_TOP_FACES; break;
                                    case  1: meshtype = CElement.MeshTypes_e.SHELL_MESH_BOTTOM_FACES; break;
                                    case -1: meshtype = CElement.MeshTypes_e.SOLID_MESH; break;
                                    default: meshtype = CElement.MeshTypes_e.SOLID_MESH; break;
                                }
                                ConcurrentDictionary<long, CNode> surfaceNodes  = new ConcurrentDictionary<long, CNode>();
                                ConcurrentDictionary<long, CNode> interiorNodes = new ConcurrentDictionary<long, CNode>();
                                CNode addedNode = this.AddNode(tensorValuesSurfaceElement, this.dictSurfaceNodesWithCorrespondingNormalVectors, this.nodesSurface_NumNormals, this.nodesSurface_NormalVecs, dictStressValues, ref surfaceNodes, ref interiorNodes);
                                if (!solidNodes.ContainsKey(addedNode.NodeIndex))
                                    solidNodes.TryAdd(addedNode.NodeIndex, addedNode);
                                CElement newElement = new CElement(id, CElement.ElementTypes_e.SURFACE, meshtype, surfaceNodes, interiorNodes);
                                // On a lost race, TryAdd on the stored element's maps keeps any
                                // node already present there.
                                if (!elements.TryAdd(id, newElement))
                                {
                                    foreach (var n in surfaceNodes) elements[id].SurfaceNodes.TryAdd(n.Key, n.Value);
                                    foreach (var n in interiorNodes) elements[id].InteriorNodes.TryAdd(n.Key, n.Value);
                                }
                            }
                            
                            lock (countLock)
                            {
                                // Computed before the increment, so with 400 rows the first report
                                // is 0 and the last is 399 / 400 * 100 = 99.75, rounded to 100.
                                int percentage = Convert.ToInt16(((double)lCounter / (double)tensorValuesSurfaceElements.Length) * 100);
                                lCounter++;
                                progress.bw.ReportProgress(percentage);
                            }
                            // Cancelling stops the loop and is handed back to the caller.
                            if (progress.bw.CancellationPending)
                            {
                                bStepCancelled = true;
                                e.Cancel = true;
                                e.Result = false;
                                state.Stop();
                            }
                        }
                        catch (Exception ex)
                        {
                            // A failing row, such as one whose node has no stress block, is logged
                            // with its index and skipped.
                            progress.Errors.Add("=> Schritt 3: " + i + "\n" + ex.Message);
                        }
                    });
                });
                task.Start();
                // Start followed by WaitAll keeps the worker blocked here, so e.Result is set only
                // after all rows are processed or the loop has stopped.
                Task.WaitAll(new Task[] { task });
                task.Dispose();
                e.Result = true;
            };
            // BackgroundWorker raises ProgressChanged on the dialog's thread, so the label is set
            // directly here without Invoke.
            progress.bw.ProgressChanged += delegate (object sender, ProgressChangedEventArgs e)
            {
                progress.status.Text = "Element " + lCounter + " / " + tensorValuesSurfaceElements.Length + "   ( " + e.ProgressPercentage + "% )";
                progress.Refresh();
            };
            progress.bw.RunWorkerCompleted += delegate (object sender, RunWorkerCompletedEventArgs e)
            {
                sw.Stop();
            };
            progress.ShowDialog();
            progress.Dispose();
            progress     = null;
            // Outputs are assigned only after the dialog has closed, so the caller always receives
            // the finished maps.
            bCancelled   = bStepCancelled;
            elements_out = elements;
            solidNodes_out = solidNodes;
        }

        /// <summary>
        /// Major revision number plus 1992 gives the release year, e.g. revision "26.x" gives 2018,
        /// the threshold Main checks before creating plots; no application gives -1.
        /// </summary>
        public int GetSWXVersion(SldWorks oSWApp)
        {
            if (oSWApp == null)
                return -1;
            string[] SWRevA = oSWApp.RevisionNumber().Split('.');
            return (Convert.ToInt16(SWRevA[0]) + 1992);
        }


        public void GetSolidElementList()
        {
            // The whole-mesh element list replaces elementsSurface; Main takes this path when no
            // faces are selected.
            this.lMeshQueryResult = this.cwMesh.GetSolidElementList(0.0, 0, out this.elementsSurface);
        }

        public void GetSurfaceNodesAndNormals()
        {
            // Writes all three surface fields at once; Main then checks each against DBNull before
            // going on.
            this.lMeshQueryResult = this.cwMesh.GetSurfaceNodesAndNormals(out this.nodesSurface, out this.nodesSurface_NumNormals, out this.nodesSurface_NormalVecs);
        }

        public void GetNodesWithCorrespondingNormalVectors()
        {
            // Must run after GetSurfaceNodesAndNormals, since it reads the three fields that call
            // fills.
            this.dictSurfaceNodesWithCorrespondingNormalVectors = GetNodesWithCorrespondingNormalVectors(this.nodesSurface, this.nodesSurface_NumNormals, this.nodesSurface_NormalVecs);
        }

        public bool GetStressTensorValuesForAllNodesOfElement(out object[] tensorValuesSurfaceElements)
        {
            int iError = -1;
            // Reads tensor values for every node of each element in elementsSurface; any code
            // other than success returns false, with the out array still holding whatever the call
            // returned.
            tensorValuesSurfaceElements = cwResults.GetStressTensorValuesForAllNodesOfElement(this.elementsSurface, (int)swsStrengthUnit_e.swsStrengthUnitNewtonPerSquareMillimeter, 1, out iError);
            if (iError != (int)swsResultsError_e.swsResultsErrorSuccessful)
                return false;
            return true;
        }

        /// <summary>
        /// Ordnet jedem Oberflächen-Knoten seine Normalen-Vektoren zu
        /// </summary>
        private ConcurrentDictionary<long, object[]> GetNodesWithCorrespondingNormalVectors(object nids, object nnormals, object nvecs)
        {
            object[] nidsArray          = (object[])nids;
            object[] numNormalsArray    = (object[])nnormals;
            object[] normalVectorsArray = (object[])nvecs;

            var output = new ConcurrentDictionary<long, object[]>();
            // v walks the flat normals array across all nodes, three entries per normal; e.g.
            // counts {2, 1} give the first node the vectors at entries 0-2 and 3-5 and the second
            // node those at 6-8.
            int v = 0;
            for (int i = 0; i <= nidsArray.GetUpperBound(0); i++)
            {
                object[] nodeNormals = new object[(int)numNormalsArray[i]];
                for (int j = 0; j < (int)numNormalsArray[i]; j++)
                {
                    nodeNormals[j] = new double[] { (double)normalVectorsArray[v], (double)normalVectorsArray[v + 1], (double)normalVectorsArray[v + 2] };
                    v += 3;
                }
                // Ids are unboxed as int and widened to the long key; a duplicate id keeps its
                // first normals.
                output.TryAdd((int)nidsArray[i], nodeNormals);
            }
            return output;
        }
        /// <summary>
        /// Turns one tensor row into a CNode, a surface node if its id has normals in
        /// SurfaceNodesWithNormalVectors and an interior node otherwise. It reads the node's stress
        /// block from dictStressValues, stores the node in the element map passed by ref and in the
        /// instance-wide surface or interior map, and returns it.
        /// </summary>
        public CNode AddNode(object v, ConcurrentDictionary<long, object[]> SurfaceNodesWithNormalVectors, object numNormals, object normalVecs,
                             ConcurrentDictionary<string, object[]> dictStressValues, ref ConcurrentDictionary<long, CNode> surfaceNodes, ref ConcurrentDictionary<long, CNode> interiorNodes)
        {
            object[] a      = (object[])v;
            long node_id    = Convert.ToInt64(a[2]);
            object[] val    = null;
            // A node id without a stress block leaves val null, so reading val[7] below throws and
            // ProcessStep3 logs the row as an error.
            if (dictStressValues.ContainsKey(node_id.ToString()))
                dictStressValues.TryGetValue(node_id.ToString(), out val);
            if (SurfaceNodesWithNormalVectors.ContainsKey(node_id))
            {
                #region Knoten ist Oberflächen-Knoten
                double x = 0.0, ycoord = 0.0, zcoord = 0.0;
                // Coordinates come from the mesh by node id, not from the tensor row.
                this.cwMesh.GetNodeLocation((int)node_id, out x, out ycoord, out zcoord);
                var tensorValues = new double[6];
                tensorValues[0]  = Convert.ToDouble(a[3]);
                tensorValues[1]  = Convert.ToDouble(a[4]);
                tensorValues[2]  = Convert.ToDouble(a[5]);
                tensorValues[3]  = Convert.ToDouble(a[6]);
                tensorValues[4]  = Convert.ToDouble(a[7]);
                tensorValues[5]  = Convert.ToDouble(a[8]);

                SurfaceNodesWithNormalVectors.TryGetValue(node_id, out object[] normalVectors);
                CNode node = new CNode(node_id, CNode.NodeTypes_e.SURFACE, x, ycoord, zcoord,
                                                         Convert.ToDouble(val[7]),     // S_1
                                                         Convert.ToDouble(val[8]),     // S_2
                                                         Convert.ToDouble(val[9]),     // S_3
                                                         Convert.ToDouble(val[10]),     // S_Mises
                                                         new CSurfaceNodeData(tensorValues, normalVectors));
                // The instance-wide map keeps the first CNode per id while the element map
                // receives this new instance, so elements sharing a node hold separate CNode
                // objects.
                if (!this.dictSurfaceNodes.ContainsKey(node_id))
                    this.dictSurfaceNodes.TryAdd(node_id, node);
                // Offset coordinates are computed only for fatigue and combined runs, using
                // dDelta_S from the calculation input.
                if (this.cFKMCalc.CalcMode == CFKMCalculation.CalcMode_e.ERMUEDUNG || this.cFKMCalc.CalcMode == CFKMCalculation.CalcMode_e.BEIDE)
                    node.SurfaceNodeData.CalcOffsetCoords(ref node, this.cFKMCalc.auslastungInput.dDelta_S);
                surfaceNodes.TryAdd(node_id, node);
                return node;
                #endregion
            }
            else
            {
                #region Knoten ist Volumen-Knoten (führt evtl dazu, dass Auslastung=0)
                double x = 0.0, y = 0.0, z = 0.0;
                this.cwMesh.GetNodeLocation((int)node_id, out x, out y, out z);
                double[] tensorValues = new double[6];
                tensorValues[0] = Convert.ToDouble(a[3]);
                tensorValues[1] = Convert.ToDouble(a[4]);
                tensorValues[2] = Convert.ToDouble(a[5]);
                tensorValues[3] = Convert.ToDouble(a[6]);
                tensorValues[4] = Convert.ToDouble(a[7]);
                tensorValues[5] = Convert.ToDouble(a[8]);
                // Interior nodes get no surface data; their interior data starts with -1 and -1.0
                // as passed here.
                CNode node = new CNode(node_id, CNode.NodeTypes_e.INTERIOR, x, y, z,
                                                        Convert.ToDouble(val[7]),     // S_1
                                                        Convert.ToDouble(val[8]),     // S_2
                                                        Convert.ToDouble(val[9]),     // S_3
                                                        Convert.ToDouble(val[10]),     // S_Mises
                                                        null,
                                                        new CInteriorNodeData(tensorValues, -1, -1.0));
                if (!this.dictInteriorNodes.ContainsKey(node_id))
                    this.dictInteriorNodes.TryAdd(node_id, node);
                interiorNodes.TryAdd(node_id, node);
                return node;
                #endregion
            }
        }

        /// <summary>
        /// Liest bei gewünschtem Material, die Eigenschaften EX, SIGYLD & SIGXT aus
        /// </summary>
        public bool ParseMaterialDatabase(string sMaterialName, out double dPropertyValue_EX, out double dPropertyValue_SIGYLD, out double dPropertyValue_SIGXT)
        {
            // -1 marks a property that was not found; a value stays -1 if the material is missing
            // or its entry lacks that property.
            dPropertyValue_EX      = -1;
            dPropertyValue_SIGYLD  = -1;
            dPropertyValue_SIGXT   = -1;
            // Databases are searched in the order SOLIDWORKS returns them; the first material
            // whose name matches ends the search with true.
            foreach (string xmlName in swApp.GetMaterialDatabases())
            {
                XmlDocument xDoc = new XmlDocument();
                // With XmlResolver set to null, XmlDocument does not resolve external references
                // while loading.
                xDoc.XmlResolver = null;
                xDoc.Load(xmlName);
                foreach (XmlNode childNode in xDoc.SelectNodes("//material"))
                {
                    // Both names are lowercased before comparing, so "AISI 1020" matches "aisi
                    // 1020".
                    if (childNode.Attributes["name"].Value.ToString().ToLower() == sMaterialName.ToLower()) // hier die Konvertieren damit es matched
                    {
                        XmlNode physicalproperties  = childNode.SelectSingleNode("physicalproperties");
                        XmlNode pEX                 = physicalproperties.SelectSingleNode("EX");
                        XmlNode pSIGYLD             = physicalproperties.SelectSingleNode("SIGYLD");
                        XmlNode pSIGXT              = physicalproperties.SelectSingleNode("SIGXT");
                        if (pEX != null)
                            dPropertyValue_EX       = Convert.ToDouble(pEX.Attributes["value"].Value, System.Globalization.CultureInfo.InvariantCulture);
                        if (pSIGYLD != null)
                            dPropertyValue_SIGYLD   = Convert.ToDouble(pSIGYLD.Attributes["value"].Value, System.Globalization.CultureInfo.InvariantCulture);
                        if (pSIGXT != null)
                            dPropertyValue_SIGXT    = Convert.ToDouble(pSIGXT.Attributes["value"].Value, System.Globalization.CultureInfo.InvariantCulture);
                        return true;
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Ermittelt das Default-Material des Bauteils
        /// </summary>
        public void GetDefaultProperties(out double dPropertyValue_EX, out double dPropertyValue_SIGYLD, out double dPropertyValue_SIGXT)
        {
            // Reads from the material InitCosmos bound for the first body. Only the EX lookup is
            // guarded, so a failure there yields 0, while exceptions from the SIGYLD or SIGXT
            // lookups reach the caller.
            int iError  = -1;
            try
            {
                dPropertyValue_EX     = CwMaterial.GetPropertyByName(MaterialPropertyOption, "EX", out iError);
            }
            catch (Exception) { dPropertyValue_EX     = 0; }
            dPropertyValue_SIGYLD     = cwMat.GetPropertyByName(MaterialPropertyOption, "SIGYLD", out iError);
            dPropertyValue_SIGXT      = cwMat.GetPropertyByName(MaterialPropertyOption, "SIGXT", out iError);
        }

        public enum VisibilityMode
        {
            USERINTERFACE = 0,
            CONSOLE = 1
        }
        /// <summary>
        /// Local copy of result error codes; only the success value is compared here, in
        /// GetStressTensorValuesForAllNodesOfElement.
        /// </summary>
        public enum swsResultsError_e
        {
            swsResultsErrorDatabaseNotAvailable = 1,
            swsResultsErrorIncompatibleStudy = 8,
            swsResultsErrorIncorrectCodeNumber = 6,
            swsResultsErrorIncorrectModeShape = 9,
            swsResultsErrorIncorrectReferenceEntity = 3,
            swsResultsErrorIncorrectStepNumber = 2,
            swsResultsErrorInvalidComponent = 5,
            swsResultsErrorInvalidEntity = 7,
            swsResultsErrorNoResultType = 4,
            swsResultsErrorSuccessful = 0
        }

        /// <summary>
        /// Only the N/mm² value is defined; both GetStress and the tensor query request it.
        /// </summary>
        public enum swsStrengthUnit_e
        {
            swsStrengthUnitNewtonPerSquareMillimeter = 3
        }


    }
}
