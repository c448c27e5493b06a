/*
 * Computes a per-node static or fatigue utilisation for the surface nodes of a finite-element
 * stress result, and saves and restores the inputs of that calculation in an XML settings file.
 * The public input structs are filled by LoadFromFile or by the caller; CalcStatisch and
 * CalcErmuedung then copy them into the per-node methods on the background worker of a progress
 * dialog. Each node's utilisation is stored on the node, and the largest one and its node are
 * tracked in the class fields. One "node,utilisation" line per distinct node is written to the
 * Results folder under the data path from pwFKM. Set BaseName before saving or calculating,
 * because the settings file name and both result file names are derived from it.
 */
using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Collections.Generic;
using SolidWorks.Interop.sldworks;
using System.Collections.Concurrent;
using System.Xml;
using DalviMex;

namespace DraveTra.PWSimExtender.Kernel
{
    /// <summary>
    /// One instance holds one calculation setup: the three input structs, the base name and the
    /// result maxima. LoadFromFile registers the instance as pwFKM.cFKMCalc.
    /// </summary>
    public class CFKMCalculation
    {
        /// <summary>
        /// Used as a composite format string. BaseName, NameStatisch and NameErmuedung put "",
        /// "_statisch" or "_ermüdung" into its {0} placeholder. For example, "Housing{0}" gives
        /// "Housing_statisch". Without a placeholder, all three names come out equal.
        /// </summary>
        private string sBaseName = "";
        private string sCalculationNameStatisch = "";
        private string sCalculationNameErmuedung = "";

        /// <summary>
        /// Receives one semicolon-separated raw line per surface-node visit and is cleared at the
        /// start of CalcStatisch. Because it is declared dynamic, Clear and AppendLine are bound at
        /// run time.
        /// </summary>
        private dynamic statischCSV = new StringBuilder();
        /// <summary>
        /// Receives "node,utilisation" lines, one per distinct node index. CalcStatisch writes it
        /// to Results/&lt;NameStatisch&gt;.csv.
        /// </summary>
        private dynamic statischCSV_ResultPlot = new StringBuilder();

        private dynamic ermuedungCSV = new StringBuilder();
        private dynamic ermuedungCSV_ResultPlot = new StringBuilder();

        public string sUsedMaterial = "";
        public string sCurrMaterial = "";

        public List<Face2> selectedFaces = new List<Face2>();

        /// <summary>
        /// Stored in the settings XML as its integer value, so the order matters: NONE = 0,
        /// STATISCH = 1, ERMUEDUNG = 2, BEIDE = 3.
        /// </summary>
        public enum CalcMode_e
        {
            NONE = 0,
            STATISCH,
            ERMUEDUNG,
            BEIDE
        };
        #region Structs
        /// <summary>
        /// Material, size, plasticity and safety inputs shared by both checks. It is a struct, so
        /// each per-node method receives a copy and its local overrides (d_eff capping, forced K_A)
        /// never reach the stored field.
        /// </summary>
        public struct General_InputData
        {
            public bool bGussteil;
            public bool bDuktil;
            public bool bSurface;
            public bool bStahl;

            public int iWerkstoffgruppe;
            public double R_mN;
            public double R_pN;
            public double E;
            public double A;

            public double d_eff;
            public double d_eff_n;
            public double a_dm;
            public double a_dp;

            public double K_A;

            public bool bPlastischerFleck;
            public double K_p;
            public double Epsilon_0;

            public double j_S;
            public double q;

            public bool bUseTemperature;
            public double T;
            public double t;
        };

        /// <summary>
        /// Inputs used only by the static check: reduction factors per principal direction, the j_
        /// safety factors, the selector for the temperature formula and the coefficients that this
        /// formula uses.
        /// </summary>
        public struct AuslastungStatisch_InputData
        {
            public double f_Sigma1;
            public double K_NL1;

            public double f_Sigma2;
            public double K_NL2;

            public double f_Sigma3;
            public double K_NL3;

            public double j_m;
            public double j_mt;
            public double j_p;
            public double j_pt;

            public int iWerkstoff_KTmp;
            public double K_Tm;
            public double K_Tp;
            public double K_Ttm;
            public double K_Ttp;
            public double C_m;
            public double C_p;
            public double a_Tm;
            public double a_Ttm;
            public double a_Ttp;
            public double b_Ttm;
            public double b_Ttp;
            public double c_Ttm;
            public double c_Ttp;
        };

        /// <summary>
        /// Inputs for the fatigue check. dDelta_S is persisted under the Allgemein section, and j_G
        /// is also read by the static check for cast parts.
        /// </summary>
        public struct Auslastung_InputData
        {
            public double dDelta_S;

            public double f_wSigma;
            public double j_F;
            public double j_G;
            public double K_f;
            public double a_RSigma;
            public double R_mNMin;
            public double R_z;
            public double K_V;
            public double K_S;
            public double K_NLE;
            public double a_M;
            public double b_M;
            public double R;
            public double N_quer;
            public double a_G;
            public double b_G;
            public int iWerkstoff_K_TD;
            public double a_TD;
            public int iFestigkeit;
            public int iUeberlastfall;
        };
        #endregion Structs
        #region Public Variables
        private CalcMode_e _calcMode = CalcMode_e.NONE;

        #region Ermüdung
        /// <summary>
        /// Holds the running maximum utilisation as a plain ratio while CalcErmuedung runs. Once
        /// the CSV has been written, it is replaced by that ratio in percent, rounded to two
        /// decimals.
        /// </summary>
        public double _Ermuedung_Auslastung = 0;
        /// <summary>
        /// The node whose utilisation set _Ermuedung_Auslastung. It stays null when no node rises
        /// above the starting value 0.
        /// </summary>
        public CNode ermuedung_nodeAuslastung = null;
        #endregion Ermüdung
        #region Statisch
        /// <summary>
        /// Same lifecycle as _Ermuedung_Auslastung, but for CalcStatisch: a ratio during the run
        /// and a rounded percentage afterwards.
        /// </summary>
        public double _Statisch_Auslastung = 0;
        public CNode statisch_nodeAuslastung = null;
        #endregion Statisch
        #endregion Public Variables
        #region Analyse Variablen
        public object cwStatischResultPlot = null;
        public object cwErmuedungResultPlot = null;
        #endregion Analyse Variablen
        #region Input Datenfelder
        /// <summary>
        /// These are public fields, not properties, so LoadFromFile can pass their members by ref
        /// straight into ReadValue.
        /// </summary>
        public General_InputData generalInput = new General_InputData();
        public Auslastung_InputData auslastungInput = new Auslastung_InputData();
        public AuslastungStatisch_InputData auslastungStatischInput = new AuslastungStatisch_InputData();
        #endregion Input Datenfelder
        #region Properties
        public CalcMode_e CalcMode
        {
            get { return _calcMode; }
            set { _calcMode = value; }
        }

        /// <summary>
        /// The getter fills the format placeholder with an empty string. This name is used for the
        /// settings file "Settings_&lt;BaseName&gt;.xml".
        /// </summary>
        public string BaseName
        {
            get { return String.Format(sBaseName, ""); }
            set { sBaseName = value; }
        }

        /// <summary>
        /// The getter always derives the name from sBaseName with "_statisch". The result is the
        /// file name of the static result CSV.
        /// </summary>
        public string NameStatisch
        {
            get { return String.Format(sBaseName, "_statisch"); }
            set { sCalculationNameStatisch = value; }
        }

        /// <summary>
        /// Derived like NameStatisch but with "_ermüdung". It names the fatigue result CSV.
        /// </summary>
        public string NameErmuedung
        {
            get { return String.Format(sBaseName, "_ermüdung"); }
            set { sCalculationNameErmuedung = value; }
        }

        public double Ermuedung_Auslastung
        {
            get
            {
                return _Ermuedung_Auslastung;
            }
            set { _Ermuedung_Auslastung = value; }
        }
        public CNode Ermuedung_NodeAuslastung
        {
            get
            {
                return ermuedung_nodeAuslastung;
            }
            set { ermuedung_nodeAuslastung = value; }
        }

        public double Statisch_Auslastung
        {
            get
            {
                return _Statisch_Auslastung;
            }
            set { _Statisch_Auslastung = value; }
        }
        public CNode Statisch_NodeAuslastung
        {
            get
            {
                return statisch_nodeAuslastung;
            }
            set { statisch_nodeAuslastung = value; }
        }
        #endregion Properties
        #region Constructor
        /// <summary>
        /// Supplies the data folder through DraveTraLib.GetDataPath2 and the property page
        /// refreshed in LoadFromFile, so it must be set before either method is used.
        /// </summary>
        private cPWFKM pwFKM = null;

        public CFKMCalculation(cPWFKM pwFKM)
        {
            this.pwFKM = pwFKM;
        }
        #endregion Constructor
        #region Serialize
        /// <summary>
        /// Writes the current inputs into "Settings_&lt;BaseName&gt;.xml" in the PWSimExtender data
        /// folder and returns that path. An existing file is loaded first and updated in place.
        /// Elements it holds beyond those written here are kept, and existing tags get new text
        /// instead of duplicates.
        /// </summary>
        public string SerializeToFile()
        {
            string sDatafolder = "";
            pwFKM.DraveTraLib.GetDataPath2("PWSimExtender", out sDatafolder);

            string path = Path.Combine(sDatafolder, "Settings_" + BaseName + ".xml");
            XmlDocument doc = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities referenced by the
            // file.
            doc.XmlResolver = null;

            // A read error is swallowed so that saving still proceeds. Any section missing
            // afterwards is created below, and doc.Save overwrites the file at the end.
            try
            {
                if (File.Exists(path))
                {
                    doc.Load(path);
                }
            }
            catch (Exception)
            {

            }

            // Each of the four sections is looked up first and appended only when absent. This
            // keeps repeated saves from growing the file.
            XmlNode einstellungen = doc.SelectSingleNode("Einstellungen");
            if (einstellungen == null)
            {
                einstellungen = doc.CreateElement("Einstellungen");
                doc.AppendChild(einstellungen);
            }

            XmlNode allgemein = einstellungen.SelectSingleNode("Allgemein");
            if (allgemein == null)
            {
                allgemein = doc.CreateElement("Allgemein");
                einstellungen.AppendChild(allgemein);
            }

            XmlNode statisch = einstellungen.SelectSingleNode("Statisch");
            if (statisch == null)
            {
                statisch = doc.CreateElement("Statisch");
                einstellungen.AppendChild(statisch);
            }

            XmlNode ermuedung = einstellungen.SelectSingleNode("Ermuedung");
            if (ermuedung == null)
            {
                ermuedung = doc.CreateElement("Ermuedung");
                einstellungen.AppendChild(ermuedung);
            }

            // Casting to int selects the int overload. For example, BEIDE is saved as "3", and
            // LoadFromFile turns it back into the enum.
            SelectNodeOrCreate(allgemein, doc, "CalcMode", (int)CalcMode);
            {
                // Booleans are saved as "True" or "False", which Convert.ToBoolean in ReadValue
                // accepts again.
                SelectNodeOrCreate(allgemein, doc, "IsGussteil", generalInput.bGussteil);
                SelectNodeOrCreate(allgemein, doc, "IsDuktil", generalInput.bDuktil);
                SelectNodeOrCreate(allgemein, doc, "IsSurface", generalInput.bSurface);
                SelectNodeOrCreate(allgemein, doc, "IsStahl", generalInput.bStahl);

                SelectNodeOrCreate(allgemein, doc, "IsPlastischerFleck", generalInput.bPlastischerFleck);

                SelectNodeOrCreate(allgemein, doc, "Werkstoffgruppe", generalInput.iWerkstoffgruppe);
                // Doubles are written with double.ToString(), which uses the current culture. The
                // decimal separator in the file therefore follows the regional settings of the
                // machine that saved it.
                SelectNodeOrCreate(allgemein, doc, "RmN", generalInput.R_mN);
                SelectNodeOrCreate(allgemein, doc, "RpN", generalInput.R_pN);
                SelectNodeOrCreate(allgemein, doc, "E", generalInput.E);
                SelectNodeOrCreate(allgemein, doc, "A", generalInput.A);

                SelectNodeOrCreate(allgemein, doc, "dEff", generalInput.d_eff);
                SelectNodeOrCreate(allgemein, doc, "dEff_n", generalInput.d_eff_n);
                SelectNodeOrCreate(allgemein, doc, "a_dm", generalInput.a_dm);
                SelectNodeOrCreate(allgemein, doc, "a_dp", generalInput.a_dp);

                SelectNodeOrCreate(allgemein, doc, "K_A", generalInput.K_A);
                SelectNodeOrCreate(allgemein, doc, "K_p", generalInput.K_p);
                SelectNodeOrCreate(allgemein, doc, "Epsilon_0", generalInput.Epsilon_0);

                SelectNodeOrCreate(allgemein, doc, "j_S", generalInput.j_S);
                SelectNodeOrCreate(allgemein, doc, "q", generalInput.q);

                SelectNodeOrCreate(allgemein, doc, "UseTemperature", generalInput.bUseTemperature);
                SelectNodeOrCreate(allgemein, doc, "T", generalInput.T);
                SelectNodeOrCreate(allgemein, doc, "t", generalInput.t);
            }
            SelectNodeOrCreate(statisch, doc, "f_Sigma1", auslastungStatischInput.f_Sigma1);
            SelectNodeOrCreate(statisch, doc, "f_Sigma2", auslastungStatischInput.f_Sigma2);
            SelectNodeOrCreate(statisch, doc, "f_Sigma3", auslastungStatischInput.f_Sigma3);
            SelectNodeOrCreate(statisch, doc, "K_NL1", auslastungStatischInput.K_NL1);
            SelectNodeOrCreate(statisch, doc, "K_NL2", auslastungStatischInput.K_NL2);
            SelectNodeOrCreate(statisch, doc, "K_NL3", auslastungStatischInput.K_NL3);

            SelectNodeOrCreate(statisch, doc, "j_m", auslastungStatischInput.j_m);
            SelectNodeOrCreate(statisch, doc, "j_mt", auslastungStatischInput.j_mt);
            SelectNodeOrCreate(statisch, doc, "j_p", auslastungStatischInput.j_p);
            SelectNodeOrCreate(statisch, doc, "j_pt", auslastungStatischInput.j_pt);

            SelectNodeOrCreate(statisch, doc, "Werkstoff_KTmp", auslastungStatischInput.iWerkstoff_KTmp);
            SelectNodeOrCreate(statisch, doc, "K_Tm", auslastungStatischInput.K_Tm);
            SelectNodeOrCreate(statisch, doc, "K_Tp", auslastungStatischInput.K_Tp);
            SelectNodeOrCreate(statisch, doc, "K_Ttm", auslastungStatischInput.K_Ttm);
            SelectNodeOrCreate(statisch, doc, "K_Ttp", auslastungStatischInput.K_Ttp);
            SelectNodeOrCreate(statisch, doc, "C_m", auslastungStatischInput.C_m);
            SelectNodeOrCreate(statisch, doc, "C_p", auslastungStatischInput.C_p);
            SelectNodeOrCreate(statisch, doc, "a_Tm", auslastungStatischInput.a_Tm);
            SelectNodeOrCreate(statisch, doc, "a_Ttm", auslastungStatischInput.a_Ttm);
            SelectNodeOrCreate(statisch, doc, "a_Ttp", auslastungStatischInput.a_Ttp);
            SelectNodeOrCreate(statisch, doc, "b_Ttm", auslastungStatischInput.b_Ttm);
            SelectNodeOrCreate(statisch, doc, "b_Ttp", auslastungStatischInput.b_Ttp);
            SelectNodeOrCreate(statisch, doc, "c_Ttm", auslastungStatischInput.c_Ttm);
            SelectNodeOrCreate(statisch, doc, "c_Ttp", auslastungStatischInput.c_Ttp);

            // Delta_S belongs to the fatigue struct but is written under Allgemein. LoadFromFile
            // reads it from the same section, so both places must move together.
            SelectNodeOrCreate(allgemein, doc, "Delta_S", auslastungInput.dDelta_S);
            SelectNodeOrCreate(ermuedung, doc, "f_wSigma", auslastungInput.f_wSigma);
            SelectNodeOrCreate(ermuedung, doc, "j_F", auslastungInput.j_F);
            SelectNodeOrCreate(ermuedung, doc, "j_G", auslastungInput.j_G);
            SelectNodeOrCreate(ermuedung, doc, "K_f", auslastungInput.K_f);
            SelectNodeOrCreate(ermuedung, doc, "a_RSigma", auslastungInput.a_RSigma);
            SelectNodeOrCreate(ermuedung, doc, "R_mNMin", auslastungInput.R_mNMin);
            SelectNodeOrCreate(ermuedung, doc, "R_z", auslastungInput.R_z);
            SelectNodeOrCreate(ermuedung, doc, "K_V", auslastungInput.K_V);
            SelectNodeOrCreate(ermuedung, doc, "K_S", auslastungInput.K_S);
            SelectNodeOrCreate(ermuedung, doc, "K_NLE", auslastungInput.K_NLE);
            SelectNodeOrCreate(ermuedung, doc, "a_M", auslastungInput.a_M);
            SelectNodeOrCreate(ermuedung, doc, "b_M", auslastungInput.b_M);
            SelectNodeOrCreate(ermuedung, doc, "R", auslastungInput.R);
            SelectNodeOrCreate(ermuedung, doc, "N_quer", auslastungInput.N_quer);
            SelectNodeOrCreate(ermuedung, doc, "a_G", auslastungInput.a_G);
            SelectNodeOrCreate(ermuedung, doc, "b_G", auslastungInput.b_G);
            SelectNodeOrCreate(ermuedung, doc, "Werkstoff_K_TD", auslastungInput.iWerkstoff_K_TD);
            SelectNodeOrCreate(ermuedung, doc, "a_TD", auslastungInput.a_TD);
            SelectNodeOrCreate(ermuedung, doc, "Festigkeit", auslastungInput.iFestigkeit);
            // The tag name must match the one in LoadFromFile exactly, including the umlaut.
            // Otherwise iUeberlastfall reads back as 0.
            SelectNodeOrCreate(ermuedung, doc, "Überlastfall", auslastungInput.iUeberlastfall);

            doc.Save(path);

            return path;
        }

        /// <summary>
        /// Finds the first child of rootNode with this tag, appends a new element when there is
        /// none, and then replaces the element's text. The four overloads differ only in how the
        /// value becomes text. Every call here passes a value, so the defaults are not used.
        /// </summary>
        private void SelectNodeOrCreate(XmlNode rootNode, XmlDocument doc, string sTagName, string sValue = "")
        {
            XmlNode node = rootNode.SelectSingleNode(sTagName);
            if (node == null)
            {
                node = doc.CreateElement(sTagName);
                rootNode.AppendChild(node);
            }

            node.InnerText = sValue;
        }

        private void SelectNodeOrCreate(XmlNode rootNode, XmlDocument doc, string sTagName, bool bValue = false)
        {
            XmlNode node = rootNode.SelectSingleNode(sTagName);
            if (node == null)
            {
                node = doc.CreateElement(sTagName);
                rootNode.AppendChild(node);
            }

            node.InnerText = bValue.ToString();
        }

        /// <summary>
        /// Current-culture formatting: 0.45 becomes "0,45" under a comma-decimal culture. ReadValue
        /// parses with the current culture too, so a file written and read under different
        /// separators can parse to a different number or fail.
        /// </summary>
        private void SelectNodeOrCreate(XmlNode rootNode, XmlDocument doc, string sTagName, double dValue = 0.0)
        {
            XmlNode node = rootNode.SelectSingleNode(sTagName);
            if (node == null)
            {
                node = doc.CreateElement(sTagName);
                rootNode.AppendChild(node);
            }

            node.InnerText = dValue.ToString();
        }

        private void SelectNodeOrCreate(XmlNode rootNode, XmlDocument doc, string sTagName, int iValue = 0)
        {
            XmlNode node = rootNode.SelectSingleNode(sTagName);
            if (node == null)
            {
                node = doc.CreateElement(sTagName);
                rootNode.AppendChild(node);
            }

            node.InnerText = iValue.ToString();
        }
        #endregion Serialize
        #region Deserialize

        /// <summary>
        /// The four ReadValue overloads give the type's default when the node is missing: an empty
        /// string, false or 0. Otherwise they convert the node text, and text that does not parse
        /// makes the Convert call throw.
        /// </summary>
        private void ReadValue(XmlNode node, ref string value)
        {
            if (node == null)
            {
                value = "";
                return;
            }
            value = node.InnerText.ToString();
        }

        private void ReadValue(XmlNode node, ref bool value)
        {
            if (node == null)
            {
                value = false;
                return;
            }
            // Convert.ToBoolean accepts "True" or "False" in any letter case. Anything else, such
            // as "1", throws FormatException.
            value = Convert.ToBoolean(node.InnerText.ToString());
        }

        private void ReadValue(XmlNode node, ref double value)
        {
            if (node == null)
            {
                value = 0;
                return;
            }
            value = Convert.ToDouble(node.InnerText.ToString());
        }

        private void ReadValue(XmlNode node, ref int value)
        {
            if (node == null)
            {
                value = 0;
                return;
            }
            value = Convert.ToInt32(node.InnerText.ToString());
        }


        /// <summary>
        /// Fills the three input structs and CalcMode from a file written by SerializeToFile. It
        /// then pushes them to the property page and registers this instance. XmlDocument.Load
        /// throws for a missing file or malformed XML, and nothing here catches that.
        /// </summary>
        public void LoadFromFile(string sXMLFile)
        {
            XmlDocument doc = new XmlDocument();
            doc.XmlResolver = null;
            doc.Load(sXMLFile);

            // Each of the four sections has to be present. A missing one is null here, and the
            // next SelectSingleNode call on it throws.
            XmlNode einstellungen = doc.SelectSingleNode("Einstellungen");

            XmlNode allgemein = einstellungen.SelectSingleNode("Allgemein");
            XmlNode statisch = einstellungen.SelectSingleNode("Statisch");
            XmlNode ermuedung = einstellungen.SelectSingleNode("Ermuedung");

            #region Allgemein
            // CalcMode is read as text, parsed as a float and truncated to int. For example, "2"
            // gives 2.0f, then 2, which is ERMUEDUNG.
            string sVal = "0";
            ReadValue(allgemein.SelectSingleNode("CalcMode"), ref sVal);
            {
                CalcMode = (CalcMode_e)(Int32)Convert.ToSingle(sVal);
            }
            {
                ReadValue(allgemein.SelectSingleNode("IsGussteil"), ref generalInput.bGussteil);
                ReadValue(allgemein.SelectSingleNode("IsDuktil"), ref generalInput.bDuktil);
                ReadValue(allgemein.SelectSingleNode("IsSurface"), ref generalInput.bSurface);
                ReadValue(allgemein.SelectSingleNode("IsStahl"), ref generalInput.bStahl);

                ReadValue(allgemein.SelectSingleNode("IsPlastischerFleck"), ref generalInput.bPlastischerFleck);

                ReadValue(allgemein.SelectSingleNode("Werkstoffgruppe"), ref generalInput.iWerkstoffgruppe);
                ReadValue(allgemein.SelectSingleNode("RmN"), ref generalInput.R_mN);
                ReadValue(allgemein.SelectSingleNode("RpN"), ref generalInput.R_pN);
                ReadValue(allgemein.SelectSingleNode("E"), ref generalInput.E);
                ReadValue(allgemein.SelectSingleNode("A"), ref generalInput.A);

                ReadValue(allgemein.SelectSingleNode("dEff"), ref generalInput.d_eff);
                ReadValue(allgemein.SelectSingleNode("dEff_n"), ref generalInput.d_eff_n);
                ReadValue(allgemein.SelectSingleNode("a_dm"), ref generalInput.a_dm);
                ReadValue(allgemein.SelectSingleNode("a_dp"), ref generalInput.a_dp);

                ReadValue(allgemein.SelectSingleNode("K_A"), ref generalInput.K_A);
                ReadValue(allgemein.SelectSingleNode("K_p"), ref generalInput.K_p);
                ReadValue(allgemein.SelectSingleNode("Epsilon_0"), ref generalInput.Epsilon_0);

                ReadValue(allgemein.SelectSingleNode("j_S"), ref generalInput.j_S);
                ReadValue(allgemein.SelectSingleNode("q"), ref generalInput.q);

                ReadValue(allgemein.SelectSingleNode("UseTemperature"), ref generalInput.bUseTemperature);
                ReadValue(allgemein.SelectSingleNode("T"), ref generalInput.T);
                ReadValue(allgemein.SelectSingleNode("t"), ref generalInput.t);
            }
            #endregion Allgemein
            #region Statisch
            ReadValue(statisch.SelectSingleNode("f_Sigma1"), ref auslastungStatischInput.f_Sigma1);
            ReadValue(statisch.SelectSingleNode("f_Sigma2"), ref auslastungStatischInput.f_Sigma2);
            ReadValue(statisch.SelectSingleNode("f_Sigma3"), ref auslastungStatischInput.f_Sigma3);
            ReadValue(statisch.SelectSingleNode("K_NL1"), ref auslastungStatischInput.K_NL1);
            ReadValue(statisch.SelectSingleNode("K_NL2"), ref auslastungStatischInput.K_NL2);
            ReadValue(statisch.SelectSingleNode("K_NL3"), ref auslastungStatischInput.K_NL3);

            ReadValue(statisch.SelectSingleNode("j_m"), ref auslastungStatischInput.j_m);
            ReadValue(statisch.SelectSingleNode("j_mt"), ref auslastungStatischInput.j_mt);
            ReadValue(statisch.SelectSingleNode("j_p"), ref auslastungStatischInput.j_p);
            ReadValue(statisch.SelectSingleNode("j_pt"), ref auslastungStatischInput.j_pt);

            ReadValue(statisch.SelectSingleNode("Werkstoff_KTmp"), ref auslastungStatischInput.iWerkstoff_KTmp);
            ReadValue(statisch.SelectSingleNode("K_Tm"), ref auslastungStatischInput.K_Tm);
            ReadValue(statisch.SelectSingleNode("K_Tp"), ref auslastungStatischInput.K_Tp);
            ReadValue(statisch.SelectSingleNode("K_Ttm"), ref auslastungStatischInput.K_Ttm);
            ReadValue(statisch.SelectSingleNode("K_Ttp"), ref auslastungStatischInput.K_Ttp);
            ReadValue(statisch.SelectSingleNode("C_m"), ref auslastungStatischInput.C_m);
            ReadValue(statisch.SelectSingleNode("C_p"), ref auslastungStatischInput.C_p);
            ReadValue(statisch.SelectSingleNode("a_Tm"), ref auslastungStatischInput.a_Tm);
            ReadValue(statisch.SelectSingleNode("a_Ttm"), ref auslastungStatischInput.a_Ttm);
            ReadValue(statisch.SelectSingleNode("a_Ttp"), ref auslastungStatischInput.a_Ttp);
            ReadValue(statisch.SelectSingleNode("b_Ttm"), ref auslastungStatischInput.b_Ttm);
            ReadValue(statisch.SelectSingleNode("b_Ttp"), ref auslastungStatischInput.b_Ttp);
            ReadValue(statisch.SelectSingleNode("c_Ttm"), ref auslastungStatischInput.c_Ttm);
            ReadValue(statisch.SelectSingleNode("c_Ttp"), ref auslastungStatischInput.c_Ttp);
            #endregion Statisch
            #region Ermüdung
            // Read from Allgemein, matching where SerializeToFile writes it.
            ReadValue(allgemein.SelectSingleNode("Delta_S"), ref auslastungInput.dDelta_S);
            ReadValue(ermuedung.SelectSingleNode("f_wSigma"), ref auslastungInput.f_wSigma);
            ReadValue(ermuedung.SelectSingleNode("j_F"), ref auslastungInput.j_F);
            ReadValue(ermuedung.SelectSingleNode("j_G"), ref auslastungInput.j_G);
            ReadValue(ermuedung.SelectSingleNode("K_f"), ref auslastungInput.K_f);
            ReadValue(ermuedung.SelectSingleNode("a_RSigma"), ref auslastungInput.a_RSigma);
            ReadValue(ermuedung.SelectSingleNode("R_mNMin"), ref auslastungInput.R_mNMin);
            ReadValue(ermuedung.SelectSingleNode("R_z"), ref auslastungInput.R_z);
            ReadValue(ermuedung.SelectSingleNode("K_V"), ref auslastungInput.K_V);
            ReadValue(ermuedung.SelectSingleNode("K_S"), ref auslastungInput.K_S);
            ReadValue(ermuedung.SelectSingleNode("K_NLE"), ref auslastungInput.K_NLE);
            ReadValue(ermuedung.SelectSingleNode("a_M"), ref auslastungInput.a_M);
            ReadValue(ermuedung.SelectSingleNode("b_M"), ref auslastungInput.b_M);
            ReadValue(ermuedung.SelectSingleNode("R"), ref auslastungInput.R);
            ReadValue(ermuedung.SelectSingleNode("N_quer"), ref auslastungInput.N_quer);
            ReadValue(ermuedung.SelectSingleNode("a_G"), ref auslastungInput.a_G);
            ReadValue(ermuedung.SelectSingleNode("b_G"), ref auslastungInput.b_G);
            ReadValue(ermuedung.SelectSingleNode("Werkstoff_K_TD"), ref auslastungInput.iWerkstoff_K_TD);
            ReadValue(ermuedung.SelectSingleNode("a_TD"), ref auslastungInput.a_TD);
            ReadValue(ermuedung.SelectSingleNode("Festigkeit"), ref auslastungInput.iFestigkeit);
            ReadValue(ermuedung.SelectSingleNode("Überlastfall"), ref auslastungInput.iUeberlastfall);
            #endregion Ermüdung

            // Runs only after every field has been read, so the property page receives the loaded
            // values. It also makes this instance the one pwFKM calculates with.
            pwFKM.UserAddin.ppage.LoadSettings(this, this);
            pwFKM.cFKMCalc = this;
        }

        #endregion Deserialize
        #region Berechnung
        /// <summary>
        /// Fatigue utilisation of one surface node. For each principal direction it builds a
        /// component utilisation from the stress ratio R, a size-corrected strength, a support
        /// factor based on the stress drop towards nearestInteriorNode, and the mean-stress,
        /// spectrum, plasticity and temperature factors. The three component utilisations are
        /// blended into one value using q. That value is stored on the node, and the running
        /// maximum is raised when it is exceeded. The struct arguments are copies.
        /// </summary>
        private void Calc_ErmuedungAuslastung(CNode surfaceNode, CNode nearestInteriorNode, General_InputData generalInput, Auslastung_InputData auslastungInput, ref double dMaxAuslastung, ref CNode maxAuslastungNode)
        {
            double sigmaAbs = surfaceNode.VonMises;

            double sigmaASig1 = 0.0;
            double sigmaASig2 = 0.0;
            double sigmaASig3 = 0.0;

            // Direction 1, 2 and 3 read P1, P2 and P3 of both nodes. The component result lands in
            // sigmaASig1, 2 or 3.
            for (int i = 1; i <= 3; i++)
            {
                double sigmaMig = 0.0;
                double sigmaMigInt = 0.0;
                double AlternKerbn = 0.0;

                switch (i)
                {
                    case 1:
                        // sigmaMig is P·(1−R)/2 and AlternKerbn is P·(1+R)/2. With P1 = 200 and R
                        // = −1 they are 200 and 0; with R = 0 both are 100. sigmaMigInt is the
                        // same split applied to the interior node.
                        sigmaMig = (surfaceNode.P1 - auslastungInput.R * surfaceNode.P1) / 2.0;
                        sigmaMigInt = (nearestInteriorNode.P1 - auslastungInput.R * nearestInteriorNode.P1) / 2.0;
                        AlternKerbn = surfaceNode.P1 - sigmaMig;
                        break;
                    case 2:
                        sigmaMig = (surfaceNode.P2 - auslastungInput.R * surfaceNode.P2) / 2.0;
                        sigmaMigInt = (nearestInteriorNode.P2 - auslastungInput.R * nearestInteriorNode.P2) / 2.0;
                        AlternKerbn = surfaceNode.P2 - sigmaMig;
                        break;
                    case 3:
                        sigmaMig = (surfaceNode.P3 - auslastungInput.R * surfaceNode.P3) / 2.0;
                        sigmaMigInt = (nearestInteriorNode.P3 - auslastungInput.R * nearestInteriorNode.P3) / 2.0;
                        AlternKerbn = surfaceNode.P3 - sigmaMig;
                        break;
                }
                // A direction without stress amplitude adds no utilisation (its sigmaASig stays 0).
                if (sigmaMig == 0.0) continue;

                // sigmaMik is only used by overload case 2. For R = −1 it equals −sigmaMig.
                double sigmaMik = sigmaMig * auslastungInput.R;

                double cz_RmN = 0.0;
                double cz_RpN = 0.0;

                // Size factors for Rm and Rp, chosen by material group. A group number outside 0
                // to 5 leaves both at 0, which makes RmNM and RpNM 0.
                switch (generalInput.iWerkstoffgruppe)
                {
                    case 0:
                        {
                            // Group 0 example: d_eff = 30 gives 1.207·(30/7.5)^−0.1922 =
                            // 1.207·0.766 ≈ 0.925. At d_eff = 7.5 both branches give 1.207.
                            if (generalInput.d_eff <= 7.5)
                            {
                                cz_RpN = 1.207;
                                cz_RmN = 1.207;
                            }
                            else
                            {
                                cz_RpN = 1.207 * Math.Pow((generalInput.d_eff / 7.5), -0.1922);
                                cz_RmN = 1.207 * Math.Pow((generalInput.d_eff / 7.5), -0.1922);
                            }
                        }
                        break;
                    case 1:
                        {
                            cz_RmN = 1.0;
                            cz_RpN = 1.0;
                        }
                        break;
                    case 2:
                        {
                            if (generalInput.d_eff <= generalInput.d_eff_n)
                            {
                                cz_RpN = 1.0;
                                cz_RmN = 1.0;
                            }
                            else
                            {
                                // The denominator uses the reference diameter d_eff_n for the Rm and
                                // Rp factors alike.
                                cz_RmN = ( 1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff / 7.5)) / (1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff_n / 7.5));
                                // Groups 2 and 3 return 1 up to the reference diameter d_eff_n.
                                // Above it they divide the factor at d_eff by the factor at
                                // d_eff_n, so the result is 1 at d_eff = d_eff_n.
                                cz_RpN = ( 1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff / 7.5)) / (1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff_n / 7.5));
                            }
                        }
                        break;
                    case 3:
                        {
                            if (generalInput.d_eff <= generalInput.d_eff_n)
                            {
                                cz_RpN = 1.0;
                                cz_RmN = 1.0;
                            }
                            else
                            {
                                // Group 3 limits the diameter to 250, so every d_eff above 250
                                // gets the same factor as 250. Only the local struct copy is
                                // changed.
                                if (generalInput.d_eff > 250.0)
                                {
                                    generalInput.d_eff = 250.0;
                                }

                                cz_RmN = (1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff / 7.5)) / (1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff_n / 7.5));
                                cz_RpN = (1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff / 7.5)) / (1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff_n / 7.5));
                            }
                        }
                        break;
                    case 4:
                        {
                            cz_RmN = 1.0;
                            cz_RpN = 1.0;
                        }
                        break;
                    case 5:
                        {
                            // Group 5: 1 up to 12, then 1.1·(d_eff/7.5)^−0.2, and 0.6 from 150 on.
                            // For d_eff = 60 this is 1.1·0.660 ≈ 0.726. At 12 the curve gives
                            // about 1.001, which nearly meets the constant branch.
                            if (generalInput.d_eff <= 12.0)
                            {
                                cz_RpN = 1.0;
                                cz_RmN = 1.0;
                            }
                            else if (generalInput.d_eff > 12.0 && generalInput.d_eff < 150.0)
                            {
                                cz_RpN = 1.1 * Math.Pow((generalInput.d_eff / 7.5), -0.2);
                                cz_RmN = 1.1 * Math.Pow((generalInput.d_eff / 7.5), -0.2);
                            }
                            else
                            {
                                cz_RpN = 0.6;
                                cz_RmN = 0.6;
                            }
                        }
                        break;
                }
                // Size factor times K_A times the nominal strength. With cz = 0.925, K_A = 1 and
                // R_mN = 600, RmNM is about 555.
                double RmNM = cz_RmN * generalInput.K_A * generalInput.R_mN;
                double RpNM = cz_RpN * generalInput.K_A * generalInput.R_pN;

                // The fatigue strength scales linearly with RmNM. For example, f_wSigma = 0.45
                // gives about 249.75.
                double sigmaW = auslastungInput.f_wSigma * RmNM;

                // Relative stress gradient from the surface and interior mean stresses over the
                // distance dDelta_S. Division by zero when dDelta_S is 0 gives infinity, which is
                // capped at 100 below.
                double f_sigmaGrds = (1.0 / auslastungInput.dDelta_S) * (1.0 - sigmaMigInt / sigmaMig);

                // Caps the gradient at 100, the upper end of the last K_sigmaG range. This also
                // catches the positive infinity that arises when dDelta_S is 0 and the interior
                // stress is below the surface stress.
                if (f_sigmaGrds > 100.0)
                {
                    f_sigmaGrds = 100.0;
                }

                double K_sigmaG = 0.0;

                // The three ranges use f, √f and f^0.25. Values at or below 0.1, including
                // negative gradients, take the first one. Example: f = 0.4, a_G = 0.5, b_G = 2700
                // and RmNM = 555 give 1 + 0.632·10^−0.706 ≈ 1.125.
                if (f_sigmaGrds <= 0.1)
                {
                    K_sigmaG = 1.0 + f_sigmaGrds * Math.Pow(10, -1 * (auslastungInput.a_G - 0.5 + RmNM / auslastungInput.b_G));
                }
                if (f_sigmaGrds > 0.1 && f_sigmaGrds <= 1.0)
                {
                    K_sigmaG = 1.0 + Math.Sqrt(f_sigmaGrds) * Math.Pow(10, -1 * (auslastungInput.a_G + RmNM / auslastungInput.b_G));
                }
                if (f_sigmaGrds > 1.0 && f_sigmaGrds <= 100.0)
                {
                    K_sigmaG = 1.0 + Math.Pow(f_sigmaGrds, 0.25) * Math.Pow(10, -1 * (auslastungInput.a_G + RmNM / auslastungInput.b_G));
                }

                double A_sigma;
                // With bSurface set, the roughness factor is 1. Otherwise it falls with log10 of
                // R_z and of 2·RmNM/R_mNMin.
                if (generalInput.bSurface == true)
                {
                    A_sigma = 1.0;
                }
                else
                {
                    A_sigma = 1.0 - auslastungInput.a_RSigma * Math.Log10(auslastungInput.R_z) * Math.Log10(2.0 * RmNM / auslastungInput.R_mNMin);
                }

                // K_NLE is applied only to cast parts; all other parts use 1.
                double K_NL = auslastungInput.K_NLE;

                if (generalInput.bGussteil == false)
                {
                    K_NL = 1.0;
                }

                // By left-to-right evaluation this is (1/K_sigmaG)·(1 + (1/K_f)·(1/A_sigma − 1))
                // divided by K_V·K_S·K_NL. With K_sigmaG = 1.125, A_sigma = 1 and the other
                // factors 1, Kd ≈ 0.889 and SigmaA ≈ 249.75/0.889 ≈ 281.
                double Kd = 1.0 / K_sigmaG * (1.0 + 1.0 / auslastungInput.K_f * (1.0 / A_sigma - 1.0)) * 1.0 / (auslastungInput.K_V * (auslastungInput.K_S * K_NL));

                // The mean-stress sensitivity grows linearly with RmNM. a_M = 0.35, b_M = −0.1 and
                // RmNM = 555 give about 0.094.
                double f_M = ((auslastungInput.a_M / 1000.0 * RmNM + auslastungInput.b_M));

                double SigmaA = sigmaW / Kd;

                double f_K = 1.0;
                double n_Line = 1E6;
                double k_Line = 5.0;

                // Case 0 scales by (10^6/N_quer)^(1/5). N_quer = 10^7 gives 0.1^0.2 ≈ 0.631. Case
                // 1 and any other value keep 1.
                switch (auslastungInput.iFestigkeit)
                {
                    case 0:
                        {
                            // Betriebsfestigkeitsberechnung (kollektivabhängig)
                            f_K = Math.Pow((n_Line / auslastungInput.N_quer), (1.0 / k_Line));
                        }
                        break;
                    case 1:
                        {
                            // Zeitfestigkeitsberechnung   (kollektivunabhängig)
                            f_K = 1.0;
                        }
                        break;
                }

                // f_KR is fixed at 1 here. When iUeberlastfall is not 0 to 3, f_R stays 0, so
                // SigmaAK becomes 0 and the component utilisation divides by zero.
                double f_KR = 1.0;
                double f_R = 0.0;
                // Überlastfall
                switch (auslastungInput.iUeberlastfall)
                {
                    case 0:
                        {
                            // R-unabh.Verfahren (MIL Verfahren)
                            double RY1_man = AlternKerbn / (f_KR * SigmaA);
                            // The range is chosen from AlternKerbn/SigmaA. With AlternKerbn = 100,
                            // SigmaA = 281 and f_M = 0.094, the ratio is 0.356, which lies between
                            // −1/(1−f_M) and 1/(1+f_M). That gives f_R = 1 − 0.094·0.356 ≈ 0.967.
                            if (RY1_man < -1.0 / (1.0 - f_M))
                            {
                                f_R = 1.0 / (1.0 - f_M);
                            }
                            if (RY1_man >= -1.0 / (1.0 - f_M) && RY1_man <= 1.0 / (1.0 + f_M))
                            {
                                f_R = 1.0 - f_M * RY1_man;
                            }
                            if (RY1_man > 1.0 / (1.0 + f_M) && RY1_man < (3.0 + f_M) / Math.Pow(1.0 + f_M, 2.0))
                            {
                                f_R = (1 + f_M / 3.0) / (1 + f_M) - f_M / 3.0 * RY1_man;
                            }
                            if (RY1_man >= (3.0 + f_M) / Math.Pow(1.0 + f_M, 2.0))
                            {
                                f_R = (3.0 + f_M) / (3.0 * Math.Pow(1.0 + f_M, 2.0));
                            }
                        }
                        break;
                    case 1:
                        {
                            // R-abh.Verfahren (AIF Verfahren)
                            if (auslastungInput.R > 1.0)
                            {
                                // This case depends only on R. For R ≤ 0 it uses
                                // AlternKerbn/sigmaMig. At R = 0 that ratio is 1, giving 1/(1 +
                                // 0.094) ≈ 0.914. R from 0.5 to 1 gives a constant, and R > 1
                                // gives 1/(1−f_M).
                                f_R = 1.0 / (1.0 - f_M);
                            }
                            if (auslastungInput.R <= 0.0)
                            {
                                f_R = 1.0 / (1.0 + f_M * AlternKerbn / sigmaMig);
                            }
                            if (auslastungInput.R > 0.0 && auslastungInput.R < 0.5)
                            {
                                f_R = (3.0 + f_M) / ((1.0 + f_M) * (3.0 + f_M * (AlternKerbn / sigmaMig)));
                            }
                            if (auslastungInput.R >= 0.5 && auslastungInput.R <= 1.0)
                            {
                                f_R = (3.0 + f_M) / (Math.Pow(1.0 + f_M, 2.0) * 3.0);
                            }
                        }
                        break;
                    case 2:
                        {
                            // R-unabh.Verfahren (MIL Verfahren)
                            double Rym_man = sigmaMik / (f_KR * SigmaA);
                            // The ratio is sigmaMik/SigmaA. For R = −1, sigmaMig = 100 and SigmaA
                            // = 281, it is −0.356, which lies between −2/(1−f_M) ≈ −2.21 and 0.
                            // That gives (1 + 0.033)/1.094 ≈ 0.945.
                            if (Rym_man < (-2.0 / (1.0 - f_M)))
                            {
                                f_R = 1.0 / (1.0 - f_M);
                            }
                            if ((Rym_man >= (-2.0 / (1.0 - f_M))) && (Rym_man <= 0.0))
                            {
                                f_R = (1.0 - f_M * Rym_man) / (1.0 + f_M);
                            }
                            if (Rym_man > 0.0 && Rym_man < 0.0 * ((3.0 + f_M) / Math.Pow(1.0 + f_M, 2.0)))
                            {
                                f_R = 1.0 / (1.0 + f_M) - f_M * Rym_man / (3.0 + f_M);
                            }
                            if (Rym_man >= 0.0 * ((3.0 + f_M) / Math.Pow(1.0 + f_M, 2.0)))
                            {
                                f_R = (3.0 + f_M) / (3.0 * Math.Pow(1.0 + f_M, 2.0));
                            }
                        }
                        break;
                    case 3:
                        {
                            // R-unabh.Verfahren (MIL Verfahren)	
                            double Rma_man = sigmaMig / (f_KR * SigmaA);

                            // The ratio is sigmaMig/SigmaA. With 0.356 and f_M = 0.094 it falls
                            // below 2/(1+f_M) ≈ 1.83, giving (1 − 0.033)/0.906 ≈ 1.067. Negative
                            // ratios take 1/(1−f_M).
                            if (Rma_man < 0.0)
                            {
                                f_R = 1.0 / (1.0 - f_M);
                            }
                            if (Rma_man >= 0.0 && Rma_man <= 2.0 / (1.0 + f_M))
                            {
                                f_R = (1.0 - f_M * Rma_man) / (1.0 - f_M);
                            }
                            if (Rma_man > 2.0 / (1.0 + f_M) && Rma_man < 1*((3.0 + f_M) / Math.Pow(1.0 + f_M, 2.0)))
                            {
                                f_R = ((3.0 + f_M) / (1.0 + f_M) - f_M * Rma_man) / (3.0 - f_M);
                            }
                            if (Rma_man >= 1*((3.0 + f_M) / Math.Pow(1.0 + f_M, 2.0)))
                            {
                                f_R = (3.0 + f_M) / (3.0 * Math.Pow(1.0 + f_M, 2.0));
                            }
                        }
                        break;
                }

                // The strength after mean stress and spectrum. For example, 0.967·281 ≈ 272, and
                // with f_K = 0.631 this becomes about 171.
                double SigmaAR = f_R * SigmaA;
                double SigmaAK = f_K * SigmaAR;

                // Parts that are not ductile count only 40 % of the elongation A as the strain
                // reserve.
                double Ar5 = generalInput.A;

                if (generalInput.bDuktil == false)
                {
                    Ar5 = 0.4 * generalInput.A;
                }

                double EpsTOE = 0.0 * (surfaceNode.TensorValues[0] + surfaceNode.TensorValues[1] + surfaceNode.TensorValues[2]) / sigmaAbs;

                double Epsi_p;

                if (EpsTOE <= 0.0)
                {
                    Epsi_p = Ar5;
                }
                else
                {
                    Epsi_p = generalInput.Epsilon_0 + 0.3 * Math.Pow((Ar5 - generalInput.Epsilon_0) / 0.3, 3 * EpsTOE);
                }

                // Begrenzung des Plastifizierungspotentials
                if (Ar5 <= generalInput.Epsilon_0)
                {
                    Epsi_p = Ar5;
                }

                double Nhm;

                // With bPlastischerFleck set, the factor is √(E·Epsi_p/RpNM) without a limit.
                // Otherwise it is capped by K_p. E = 210000, Epsi_p = 0.12 and RpNM = 400 give √63
                // ≈ 7.94, which K_p = 1.5 reduces to 1.5.
                if (generalInput.bPlastischerFleck == true)
                {
                    Nhm = Math.Sqrt(generalInput.E * Epsi_p / RpNM);
                }
                else
                {
                    Nhm = Math.Min(Math.Sqrt(generalInput.E * Epsi_p / RpNM), generalInput.K_p);
                }

                // The fatigue strength may not exceed 0.75·RpNM·Nhm. With 400 and 1.5 the limit is
                // 450, so an SigmaAK of 171 stays as it is.
                double Nhk = 0.75 * RpNM * Nhm;

                if (SigmaAK > Nhk)
                {
                    SigmaAK = Nhk;
                }

                double K_T = 1.0;

                // With temperature enabled, the factor falls linearly above a reference
                // temperature chosen by material. Case 0 at T = 160 gives 1 − 0.0014·100 = 0.86.
                // Case 3 is quadratic in T/1000, and unknown indices keep 1. No lower limit is
                // applied.
                if (generalInput.bUseTemperature == true)
                {

                    switch (auslastungInput.iWerkstoff_K_TD)
                    {
                        case 0:
                            {
                                K_T = 1.0 - 1.4 * Math.Pow(10.0, -3.0) * (generalInput.T - 60.0);
                            }
                            break;
                        case 1:
                            K_T = 1.0 - 1.4 * Math.Pow(10.0, -3.0) * (generalInput.T - 100.0);
                            break;
                        case 2:
                            K_T = 1.0 - 1.2 * Math.Pow(10.0, -3.0) * (generalInput.T - 100.0);
                            break;
                        case 3:
                            K_T = 1.0 - auslastungInput.a_TD * Math.Pow(Math.Pow(10.0, -3.0) * generalInput.T, 2.0);
                            break;
                        case 4:
                            K_T = 1.0 - 1.2 * Math.Pow(10.0, -3.0) * (generalInput.T - 50.0);
                            break;
                    }
                }
                else
                {
                    K_T = 1.0;
                }

                // The total safety factor. Cast parts also include j_G, and dividing by K_T raises
                // it when the material is hot. j_S = 1, j_F = 1.5, j_G = 1.4 and K_T = 1 give 2.1.
                double j_GForZD;

                if (generalInput.bGussteil == true)
                {
                    j_GForZD = generalInput.j_S * ((auslastungInput.j_F * auslastungInput.j_G) / K_T);
                }
                else
                {
                    j_GForZD = generalInput.j_S * ((auslastungInput.j_F) / K_T);
                }

                // The component utilisation is |sigmaMig|·j/SigmaAK. For example, 100·2.1/171 ≈
                // 1.23. Directions skipped because their amplitude is zero keep 0.
                switch (i)
                {
                    case 1:
                        sigmaASig1 = Math.Abs(sigmaMig / (SigmaAK / j_GForZD));
                        break;
                    case 2:
                        sigmaASig2 = Math.Abs(sigmaMig / (SigmaAK / j_GForZD));
                        break;
                    case 3:
                        sigmaASig3 = Math.Abs(sigmaMig / (SigmaAK / j_GForZD));
                        break;
                }
            }
            //MaxWert
            double sigmaASig_max = Math.Max(sigmaASig1, Math.Max(sigmaASig2, sigmaASig3));
            //v_MieseFKM
            double sigmaAVonMises = Math.Sqrt(0.5 * ((Math.Pow(sigmaASig1 - sigmaASig2, 2.0) + Math.Pow(sigmaASig2 - sigmaASig3, 2.0) + Math.Pow(sigmaASig3 - sigmaASig1, 2.0))));
            //sigmaASig
            double dNodeAuslastung =  generalInput.q * sigmaASig_max + (1.0 - generalInput.q) * sigmaAVonMises;

            // Above, the result blends the largest component with an equivalent of all three:
            // q·max + (1−q)·√(½Σ differences²). For components 0.75, 0.3 and 0 with q = 0.5, max =
            // 0.75 and the equivalent ≈ 0.654, giving ≈ 0.702.
            surfaceNode.Auslastung = dNodeAuslastung;

            // Only a strictly greater value replaces the maximum, so on a tie the first node keeps
            // it. The node is written through the Ermuedung_NodeAuslastung property, which stores
            // into ermuedung_nodeAuslastung.
            if (dNodeAuslastung > dMaxAuslastung)
            {
                dMaxAuslastung = dNodeAuslastung;
                Ermuedung_NodeAuslastung = surfaceNode;
            }

        }
        /// <summary>
        /// Static utilisation of one surface node. The node's utilisation is stored on it; when it
        /// exceeds the running maximum, that maximum and its node are replaced. The struct inputs
        /// are copies, so the K_A and d_eff overrides below stay local.
        /// </summary>
        private void Calc_StatischeAuslastung(CNode surfaceNode, General_InputData generalInput, AuslastungStatisch_InputData auslastungStatischInput, ref double dMaxAuslastung, ref CNode maxAuslastungNode)
        {
            double sigmaAbs = surfaceNode.VonMises;

            double sigma1 = surfaceNode.P1;
            double sigma2 = surfaceNode.P2;
            double sigma3 = surfaceNode.P3;

            double sigma = 0.0;

            // Ductile parts use the node's von Mises stress directly. Other parts combine the
            // reduced principal stresses using q.
            if (generalInput.bDuktil == true)
            {
                sigma = sigmaAbs;
            }
            else
            {
                double f_sigma1 = auslastungStatischInput.f_Sigma1;
                double f_sigma2 = auslastungStatischInput.f_Sigma2;
                double f_sigma3 = auslastungStatischInput.f_Sigma3;

                double K_NL1 = auslastungStatischInput.K_NL1;
                double K_NL2 = auslastungStatischInput.K_NL2;
                double K_NL3 = auslastungStatischInput.K_NL3;

                // The f_Sigma and K_NL reductions apply only to cast parts. For all other parts
                // they are set to 1.
                if (generalInput.bGussteil == false)
                {
                    f_sigma1 = 1.0;
                    f_sigma2 = 1.0;
                    f_sigma3 = 1.0;

                    K_NL1 = 1.0;
                    K_NL2 = 1.0;
                    K_NL3 = 1.0;
                }

                // Each principal stress is divided by its direction's factors. With factors 1,
                // principals 300, 100 and 0 stay unchanged.
                double sigma1d = sigma1 / (f_sigma1 * K_NL1);
                double sigma2d = sigma2 / (f_sigma2 * K_NL2);
                double sigma3d = sigma3 / (f_sigma3 * K_NL3);

                double sigma_max = Math.Max(Math.Max(Math.Abs(sigma1d), Math.Abs(sigma2d)), Math.Abs(sigma3d));
                double sigmaVonMises = Math.Sqrt(0.5 * (Math.Pow((sigma1d - sigma2d), 2.0) + Math.Pow((sigma2d - sigma3d), 2.0)
                    + Math.Pow((sigma3d - sigma1d), 2.0)));

                // Continuing the example with q = 0.5: max |σ| = 300 and the equivalent =
                // √(½·140000) ≈ 264.6, so sigma ≈ 282.3.
                sigma = generalInput.q * sigma_max + (1.0 - generalInput.q) * sigmaVonMises;
            }

            //Werkstoffgruppe cz_RmN


            double cz_RmN = 0.0;
            double cz_RpN = 0.0;

            // Size factors from the same group table as the fatigue check, with the same defaults
            // of 0 for unknown groups and the same cap at 250 for group 3.
            switch (generalInput.iWerkstoffgruppe)
            {
                case 0:
                    {
                        if (generalInput.d_eff <= 7.5)
                        {
                            cz_RpN = 1.207;
                            cz_RmN = 1.207;
                        }
                        else
                        {
                            cz_RpN = 1.207 * Math.Pow((generalInput.d_eff / 7.5),-0.1922);
                            cz_RmN = 1.207 * Math.Pow((generalInput.d_eff / 7.5),-0.1922);
                        }
                    }
                    break;
                case 1:
                    {
                        cz_RmN = 1.0;
                        cz_RpN = 1.0;
                    }
                    break;
                case 2:
                    {
                        if (generalInput.d_eff <= generalInput.d_eff_n)
                        {
                            cz_RpN = 1.0;
                            cz_RmN = 1.0;
                        }
                        else
                        {
                            cz_RmN = (1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff / 7.5)) / (1-0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff_n/7.5));
                            cz_RpN = (1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff / 7.5)) / (1-0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff_n / 7.5));
                        }
                    }
                    break;
                case 3:
                    {
                        if (generalInput.d_eff <= generalInput.d_eff_n)
                        {
                            cz_RpN = 1.0;
                            cz_RmN = 1.0;
                        }
                        else
                        {
                            if (generalInput.d_eff > 250.0)
                            {
                                generalInput.d_eff = 250.0;
                            }
                            cz_RmN = (1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff / 7.5)) / (1.0 - 0.7686 * generalInput.a_dm * Math.Log10(generalInput.d_eff_n / 7.5));
                            cz_RpN = ( 1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff / 7.5)) / (1.0 - 0.7686 * generalInput.a_dp * Math.Log10(generalInput.d_eff_n / 7.5));
                        }
                    }
                    break;
                case 4:
                    {
                        cz_RmN = 1.0;
                        cz_RpN = 1.0;
                    }
                    break;
                case 5:
                    {
                        if (generalInput.d_eff <= 12.0)
                        {
                            cz_RpN = 1.0;
                            cz_RmN = 1.0;
                        }
                        else if (generalInput.d_eff > 12.0 && generalInput.d_eff < 150.0)
                        {
                            cz_RpN = 1.1 * Math.Pow((generalInput.d_eff / 7.5),-0.2);
                            cz_RmN = 1.1 * Math.Pow((generalInput.d_eff / 7.5),-0.2);
                        }
                        else
                        {
                            cz_RpN = 0.6;
                            cz_RmN = 0.6;
                        }
                    }
                    break;
            }

            // The static check always uses K_A = 0.9 whatever the stored value is. With cz = 1 and
            // R_mN = 600, RmNM = 540.
            generalInput.K_A = 0.9;
            double RmNM = cz_RmN * generalInput.K_A*generalInput.R_mN;
            double RpNM = cz_RpN * generalInput.K_A*generalInput.R_pN;

            double ExCrit;

            // For parts that are not ductile, an elongation-dependent term is added to the safety
            // sum. A = 0.06 gives 0.5 − 0.5 = 0, and A = 0.24 gives −0.5.
            if (generalInput.bDuktil == false)
            {
                ExCrit = 0.5 - Math.Sqrt(generalInput.A / 0.24);
            }
            else
            {
                ExCrit = 0.0;
            }

            // Berechnung der Temperaturfaktoren für Trag- und Beanspruchung!! 
            double KTmn = auslastungStatischInput.K_Tm;
            double KTdmn = auslastungStatischInput.K_Ttm;
            double KTmp = auslastungStatischInput.K_Tp;
            double KTdmp = auslastungStatischInput.K_Ttp;

            // The first switch sets the same factor for Rm and Rp, chosen by material. Cases 4 and
            // 5 are floored at 0.1: T = 150 in case 4 gives 0.55, and T = 300 would give −0.125,
            // which becomes 0.1.
            if (generalInput.bUseTemperature == true)
            {
                switch (auslastungStatischInput.iWerkstoff_KTmp)
                {
                    case 0:
                        {
                            KTmn = 1.0 - 1.2 * Math.Pow(10.0, -3.0) * generalInput.T;

                            KTmp = 1.0 - 1.2 * Math.Pow(10.0, -3.0) * generalInput.T;
                        }
                        break;
                    case 1:
                        //FKM Guideline 6th edition   TEMPER-SHAPE-CAST-IRON
                        {
                            KTmn = 1.0 - 1.7 * Math.Pow(10.0, -3.0) * (generalInput.T - 100.0);

                            KTmp = 1.0 - 1.7 * Math.Pow(10.0, -3.0) * (generalInput.T - 100.0);
                        }
                        break;
                    case 2:
                        //FKM Guideline 6th edition   SPHEROIDAL_GRAPHITE_CAST_IRON
                        {
                            KTmn = 1.0 - 1.5 * Math.Pow(10.0, -3.0) * (generalInput.T - 100.0);

                            KTmp = 1.0 - 1.5 * Math.Pow(10.0, -3.0) * (generalInput.T - 100.0);
                        }
                        break;
                    case 3:
                        {
                            KTmn = 1.0 - auslastungStatischInput.a_Tm * Math.Pow(Math.Pow(10.0, -3.0) * generalInput.T, 2.0);

                            KTmp = 1.0 - auslastungStatischInput.a_Tm * Math.Pow(Math.Pow(10.0, -3.0) * generalInput.T, 2.0);
                        }
                        break;
                    case 4:
                        {
                            KTmn = Math.Max(1.0 - 0.0045 * (generalInput.T - 50.0), 0.1);

                            KTmp = Math.Max(1.0 - 0.0045 * (generalInput.T - 50.0), 0.1);
                        }
                        break;
                    case 5:
                        {
                            KTmn = Math.Max(1.0 - 0.0045 * (generalInput.T - 100.0), 0.1);

                            KTmp = Math.Max(1.0 - 0.0045 * (generalInput.T - 100.0), 0.1);
                        }
                        break;
                }

                // Only cases 0 to 3 compute the long-term factors KTdmn and KTdmp, from
                // temperature and duration t. Cases 4, 5 and unknown indices keep the K_Ttm and
                // K_Ttp inputs, and unknown indices also keep K_Tm and K_Tp.
                switch (auslastungStatischInput.iWerkstoff_KTmp)
                {
                    case 0:
                    case 1:
                    case 2:
                    case 3:
                        {
                            // The temperature is shifted by 273 and combined with log10 of t. T =
                            // 400, C_m = 20 and t = 10^5 give 10^−4·673·25 ≈ 1.68. The factor is
                            // then 10 raised to a quadratic in this value.
                            double f_TE = Math.Pow(10.0, -4.0) * (generalInput.T + 273.0) * (auslastungStatischInput.C_m + Math.Log10(generalInput.t));
                            double f_TE2 = Math.Pow(10.0, -4.0) * (generalInput.T + 273.0) * (auslastungStatischInput.C_p + Math.Log10(generalInput.t));


                            KTdmn = Math.Pow(10.0, (auslastungStatischInput.a_Ttm + auslastungStatischInput.b_Ttm * f_TE + auslastungStatischInput.c_Ttm * Math.Pow(f_TE, 2.0)));
                            KTdmp = Math.Pow(10.0, (auslastungStatischInput.a_Ttp + auslastungStatischInput.b_Ttp * f_TE2 + auslastungStatischInput.c_Ttp * Math.Pow(f_TE2, 2.0)));
                        }
                        break;
                }
            }
            else
            {
                // Without temperature, all four factors are 1 and the stored K_T values are
                // ignored.
                KTmn = 1.0;
                KTmp = 1.0;
                KTdmn = 1.0;
                KTdmp = 1.0;
            }

            double j_mi;

            // For cast parts, j_G is taken from the class field auslastungInput, because this
            // method receives no fatigue input.
            if (generalInput.bGussteil == true)
            {
                j_mi = auslastungInput.j_G;
            }
            else
            {
                j_mi = 1.0;
            }

            // Berechnung Werkstoffauslastung 
            double zd = generalInput.j_S * ((j_mi) * Math.Max(Math.Max(Math.Max(auslastungStatischInput.j_m / KTmn * RpNM / RmNM, auslastungStatischInput.j_p / KTmp),
                auslastungStatischInput.j_mt / KTdmn * RpNM / RmNM), auslastungStatischInput.j_pt / KTdmp) + ExCrit);

            // Plastische Vergleichsdehnung EpsTOE
            double EpsTOE = 0.0 * (surfaceNode.TensorValues[0] + surfaceNode.TensorValues[1] + surfaceNode.TensorValues[2]) / sigmaAbs;

            double Ar5;

            if (generalInput.bDuktil == true)
            {
                Ar5 = generalInput.A;
            }
            else
            {
                Ar5 = 0.4 * generalInput.A;
            }

            double Epsi_p;

            double Ex;
           if (generalInput.bStahl == false)
            {
                if (generalInput.A < 0.06)
                {
                    Ex = RpNM / generalInput.E;
                }
                else
                {
                    Ex = generalInput.Epsilon_0;
                }
            }
            else
            {
                Ex = 0.05;
	        }

            if (EpsTOE <= 0.0)
            {
                Epsi_p = Ar5;
            }
            else
            {
                Epsi_p = Ex + 0.3 * Math.Pow((Ar5 - Ex) / 0.3, 3 * EpsTOE);
            }

            // Begrenzung des Plastifizierungspotentials
            if (Ar5 <= Ex)
            {
                Epsi_p = Ar5;
            }

            double Nhm;

            if (generalInput.bPlastischerFleck == true)
            {
                Nhm = Math.Sqrt(generalInput.E * Epsi_p / RpNM);
            }
            else
            {
                Nhm = Math.Min(Math.Sqrt(generalInput.E * Epsi_p / RpNM), generalInput.K_p);
            }
            // The static limit is RpNM·Nhm, without the 0.75 used in the fatigue check. With RpNM
            // = 360 and Nhm = 1.5, Nhk is 540.
            double Nhk = RpNM * Nhm;

            // Berechnung der statischen Auslastung

            // ----------------------------------------
            // Berechnung erfolgt mit der VonMises Spannung 
            // ----------------------------------------
            double dNodeAuslastung = sigma / (Nhk / zd);

            // Above, the utilisation is sigma·zd/Nhk. zd is j_S·(j_mi·the largest of the four
            // temperature-adjusted safety terms + ExCrit). With sigma = 282.3, zd = 1.5 and Nhk =
            // 540, the result is ≈ 0.784.
            surfaceNode.Auslastung = dNodeAuslastung;
            // A strictly greater value replaces the maximum, and the node is returned through the
            // ref parameter. Because the maximum starts at 0, a run where every value is 0 or less
            // leaves the node null.
            if (dNodeAuslastung > dMaxAuslastung)
            {
                dMaxAuslastung = dNodeAuslastung;
                maxAuslastungNode = surfaceNode;
            }
        }
        #endregion Berechnung

        #region Main Calculation
        /// <summary>
        /// Runs the static check over every surface node of every element on the progress dialog's
        /// worker, then writes one "node,utilisation" line per distinct node to
        /// Results/&lt;NameStatisch&gt;.csv. Returns false on cancel or when writing fails. The CSV
        /// builders and the running maximum start empty on each call.
        /// </summary>
        public bool CalcStatisch(ConcurrentDictionary<long, CElement> elements)
        {
            // Resetting here lets the object be calculated repeatedly without lines or maxima from
            // the previous run.
            statischCSV.Clear();
            statischCSV_ResultPlot.Clear();
            _Statisch_Auslastung = 0;
            statisch_nodeAuslastung = null;
            // Tracks which node indices already have a line, because a node shared by several
            // elements would otherwise be written once per element.
            ConcurrentDictionary<long, CNode> dic = new ConcurrentDictionary<long, CNode>();

            bool bCancelled = false;
            FormProgress progress = new FormProgress();
            progress.TopMost = false;
            progress.Text = "Berechnung Statisch...";
            // DoWork runs on the dialog's background worker. Status text is therefore set through
            // Invoke on the status control, while the node results go straight into the fields of
            // this object.
            progress.bw.DoWork += (sender, e) =>
                {
                    // The elements are fetched by position on each pass, reading elements.Count
                    // anew each time.
                    for (int i = 0; i < elements.Count; i++)
                    {
                        try
                        {
                            var pair = elements.ElementAt(i);
                            long elementIndex = pair.Key;
                            CElement element = pair.Value;

                            // Progress is the share of elements already started. i = 3 of 8 gives
                            // 37.5, which Convert.ToInt16 rounds to 38 (ties go to the even
                            // number).
                            int percentage = Convert.ToInt16((((double)i / (double)elements.Count) * 100.0));

                            // Invoke waits until the UI thread has run the delegate, so the
                            // captured i still holds this iteration's value.
                            progress.status.Invoke((MethodInvoker)(() =>
                            {
                                progress.status.Text = "Element " + i + " / " + elements.Count + "   ( " + percentage + "% )";
                            }));


                            foreach (var p in element.SurfaceNodes)
                            {
                                long NodeIndex = p.Key;
                                CNode KnotenWERTE = p.Value;

                                // The fields are element index, element type as int, node index,
                                // coordinates multiplied by 1000, and the first six tensor values.
                                string sLine = String.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11}", element.ElementIndex, (int)element.ElementType, NodeIndex,
                                    KnotenWERTE.Coords[0] * 1000.0, KnotenWERTE.Coords[1] * 1000.0, KnotenWERTE.Coords[2] * 1000.0,
                                    KnotenWERTE.TensorValues[0], KnotenWERTE.TensorValues[1], KnotenWERTE.TensorValues[2], KnotenWERTE.TensorValues[3],
                                    KnotenWERTE.TensorValues[4], KnotenWERTE.TensorValues[5]);

                                statischCSV.AppendLine(sLine);

                                // Passing the class fields by ref lets the per-node method raise
                                // the shared maximum and set its node directly.
                                Calc_StatischeAuslastung(KnotenWERTE, generalInput, auslastungStatischInput, ref _Statisch_Auslastung, ref statisch_nodeAuslastung);

                                // Only the first visit of a node writes its CSV line. Later visits
                                // through other elements still recompute and overwrite the node's
                                // Auslastung and may raise the maximum.
                                if (!dic.ContainsKey(KnotenWERTE.NodeIndex))
                                {
                                    dic.TryAdd(KnotenWERTE.NodeIndex, KnotenWERTE);
                                    // The comma is replaced so the number uses a point under
                                    // comma-decimal cultures, for example "0,8523" becomes
                                    // "0.8523". This keeps the comma free as the column separator.
                                    statischCSV_ResultPlot.AppendLine(String.Format("{0},{1}",KnotenWERTE.NodeIndex, KnotenWERTE.Auslastung.ToString().Replace(",",".")));
                                }
                            }

                            // Cancellation is checked only after a whole element. Setting e.Cancel
                            // and the local flag stops the loop, and the method then returns false
                            // without writing a file.
                            progress.bw.ReportProgress(percentage);
                            if (progress.bw.CancellationPending == true)
                            {
                                bCancelled = true;
                                e.Cancel = true;
                                e.Result = false;
                                return;
                            }
                        }
                        catch (Exception ex)
                        {
                            // An error aborts only the current element, and any of its nodes not
                            // yet processed are skipped. The message is collected in
                            // progress.Errors and the loop goes on with the next element.
                            progress.Errors.Add("Schritt 5: " + i + "\n" + ex.Message);
                        }
                    }

                    e.Result = true;
                };
            // Blocks until the dialog closes. Only then are bCancelled and the collected results
            // read.
            progress.ShowDialog();
            progress.Dispose();
            progress = null;

            if (bCancelled == true)
            {
                return false;
            }

            try
            {
                string sDatafolder = "";
                pwFKM.DraveTraLib.GetDataPath2("PWSimExtender", out sDatafolder);
                if (!Directory.Exists(Path.Combine(sDatafolder, "Results")))
                {
                    Directory.CreateDirectory(Path.Combine(sDatafolder, "Results"));
                }
                // The Results folder is created on demand. An existing file with the same name is
                // overwritten.
                File.WriteAllText(Path.Combine(sDatafolder, "Results", NameStatisch + ".csv"), statischCSV_ResultPlot.ToString());

                // Turns the ratio into a percentage rounded to two decimals. For example, 0.78439
                // becomes 78.44.
                Statisch_Auslastung = Math.Round((Statisch_Auslastung*100.0), 2);
            }
            catch
            {
                // Any error while getting the path or writing makes the method return false. The
                // maximum then remains the unrounded ratio.
                return false;
            }

            return true;
        }
        /// <summary>
        /// Same flow as CalcStatisch for the fatigue check. Each surface node is evaluated together
        /// with its element's nearest interior node, and the distinct-node results are written to
        /// Results/&lt;NameErmuedung&gt;.csv. It returns false on cancel or when writing fails.
        /// </summary>
        public bool CalcErmuedung(ConcurrentDictionary<long, CElement> elements)
        {
            // Clears the CSV builders, the maximum and its node so that each run starts fresh.
            ermuedungCSV.Clear();
            ermuedungCSV_ResultPlot.Clear();
            _Ermuedung_Auslastung = 0;
            ermuedung_nodeAuslastung = null;
            ConcurrentDictionary<long, CNode> dic = new ConcurrentDictionary<long, CNode>();

            bool bCancelled = false;
            FormProgress progress = new FormProgress();
            progress.TopMost = false;
            progress.Text = "Berechnung Ermüdung...";
            progress.bw.DoWork += (sender, e) =>
                {
                    for (int i = 0; i < elements.Count; i++)
                    {
                        try
                        {
                            var pair = elements.ElementAt(i);
                            long elementIndex = pair.Key;
                            CElement element = pair.Value;

                            int percentage = Convert.ToInt16((((double)i / (double)elements.Count) * 100.0));

                            progress.status.Invoke((MethodInvoker)(() =>
                            {
                                progress.status.Text = "Element " + i + " / " + elements.Count + "   ( " + percentage + "% )";
                            }));


                            foreach (var p in element.SurfaceNodes)
                            {
                                long NodeIndex = p.Key;
                                CNode KnotenWERTE = p.Value;

                                string sLine = String.Format("{0};{1};{2};{3};{4};{5};{6};{7};{8};{9};{10};{11}", element.ElementIndex, (int)element.ElementType, NodeIndex,
                                    KnotenWERTE.Coords[0] * 1000.0, KnotenWERTE.Coords[1] * 1000.0, KnotenWERTE.Coords[2] * 1000.0,
                                    KnotenWERTE.TensorValues[0], KnotenWERTE.TensorValues[1], KnotenWERTE.TensorValues[2], KnotenWERTE.TensorValues[3],
                                    KnotenWERTE.TensorValues[4], KnotenWERTE.TensorValues[5]);

                                ermuedungCSV.AppendLine(sLine);

                                // The interior partner is looked up per element by node index. Any
                                // failure here is caught by the per-element handler, which skips
                                // the rest of that element's nodes.
                                CNode nearestInteriorNode = element.NearestNodeForSurfaceNode[KnotenWERTE.NodeIndex];
                                Calc_ErmuedungAuslastung(KnotenWERTE, nearestInteriorNode, generalInput, auslastungInput,ref _Ermuedung_Auslastung, ref ermuedung_nodeAuslastung);

                                if (!dic.ContainsKey(KnotenWERTE.NodeIndex))
                                {
                                    dic.TryAdd(KnotenWERTE.NodeIndex, KnotenWERTE);
                                    // As in the static run, a node shared by several elements
                                    // keeps the value from its first visit in the CSV. Its stored
                                    // Auslastung may later be overwritten, because the interior
                                    // partner can differ between elements.
                                    ermuedungCSV_ResultPlot.AppendLine(String.Format("{0},{1}", KnotenWERTE.NodeIndex, KnotenWERTE.Auslastung.ToString().Replace(",", ".")));
                                }
                            }

                            progress.bw.ReportProgress(percentage);
                            if (progress.bw.CancellationPending == true)
                            {
                                bCancelled = true;
                                e.Cancel = true;
                                e.Result = false;
                                return;
                            }
                        }
                        catch (Exception ex)
                        {
                            progress.Errors.Add("Schritt 5: " + i + "\n" + ex.Message);
                        }
                    }

                    e.Result = true;
                };
            progress.ShowDialog();
            progress.Dispose();
            progress = null;

            if (bCancelled == true)
            {
                return false;
            }

            try
            {
                string sDatafolder = "";
                pwFKM.DraveTraLib.GetDataPath2("PWSimExtender", out sDatafolder);
                if (!Directory.Exists(Path.Combine(sDatafolder, "Results")))
                {
                    Directory.CreateDirectory(Path.Combine(sDatafolder, "Results"));
                }
                // Written only when the run was not cancelled. A file left by an earlier run is
                // replaced.
                File.WriteAllText(Path.Combine(sDatafolder, "Results", NameErmuedung + ".csv"), ermuedungCSV_ResultPlot.ToString());
                // Converts the maximum ratio to a percentage with two decimals, for example 1.2265
                // to 122.65. A value above 100 means the fatigue limit is exceeded.
                Ermuedung_Auslastung = Math.Round((Ermuedung_Auslastung * 100.0), 2);
            }
            catch
            {
                return false;
            }

            return true;
        }
        #endregion Main Calculation
    }
}
