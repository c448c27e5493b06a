/*
 * Wraps license checks, registry lookups and host-version helpers for a SolidWorks add-in, and
 * exposes them to COM. Init must run first, either directly or through the five-argument
 * constructor. It derives the product name, the version and the HKLM settings key, then reads the
 * use_flexnet switch that decides which back end every public license method uses: a
 * PWLicenseManager3 object created per call, or a License object kept in mLicenseObj from checkout
 * to check-in. The remaining methods read and write per-product data folders under two vendor
 * registry roots, judge the running SolidWorks release from its revision number, export a registry
 * key to an INI file, and map major version numbers and year/day codes to release years and
 * service-pack labels.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;
using Microsoft.Win32;
using System.Linq;
using IniParsing;
using ConfigModel;
using ConfigParsing;

namespace DalviMex
{
    /// <summary>
    /// Exposed to COM under a fixed GUID, so existing COM registrations keep resolving this class
    /// only while the GUID stays the same.
    /// </summary>
    [Guid("A0CAAF5A-8C42-48F5-95B0-696EF867F092"), ComVisible(true)]
    public class DraveTra
    {
        #region Private Members

        /// <summary>
        /// Both constructors set this to true before Init replaces it. Every PWLicenseManager3
        /// activation and return call receives its negation.
        /// </summary>
        private bool m_bGermanLng;
        /// <summary>
        /// Product key for every license call. With use_flexnet on, Init cuts it at the last
        /// ".exe", so "Tool_A.exe" becomes "Tool_A". Otherwise it keeps the name exactly as passed.
        /// </summary>
        private string mProduct;
        /// <summary>
        /// Full version text as given to Init. IsBetaVersion parses it, and
        /// ShowLicenseForm_WithLicenseObj copies it into its result text.
        /// </summary>
        private string mVer;
        /// <summary>
        /// Version sent with license calls. With use_flexnet on, Init keeps only the first two dot
        /// parts, so "3.2.1" gives "3.2". Otherwise it is the full version text.
        /// </summary>
        private string mVerSub;
        /// <summary>
        /// Info text handed to the activation forms. The silent activation and return paths append
        /// a suffix to a copy of it and never change the field itself.
        /// </summary>
        private string mInfoText;
        private string mHelpFile;
        /// <summary>
        /// HKCU subkey that holds the VersionCheck value. GetRegEntry builds it from mProduct.
        /// IsValidSWXVersion fills it in if it is still empty and keeps the result for later calls.
        /// </summary>
        private string sRegEntryPath;
        /// <summary>
        /// HKLM subkey, from GetVersionName, where use_flexnet, license_file, acquire_timeout and
        /// hostname are read. Init must set it before UseFlexNet runs.
        /// </summary>
        private string sRegDataPath;
        /// <summary>
        /// Set once in Init from the registry. It decides which back end ShowLicenseForm,
        /// CheckForLicense, CheckForLicenseSilent and ReturnFloatingLicense delegate to.
        /// </summary>
        private bool m_bUseFlexNet;
        /// <summary>
        /// Holds the License object between a checkout and the check-in that later releases it.
        /// CheckForLicense_WithLicenseObj creates it, and ShowLicenseForm_WithLicenseObj or
        /// ReturnFloatingLicense_WithLicenseObj check it in and drop it.
        /// </summary>
        private SolidLine.License mLicenseObj;
        /// <summary>
        /// License file path that UseFlexNet fills during Init. It is empty when use_flexnet is
        /// off.
        /// </summary>
        private string m_sLicenseFile;

        #endregion

        #region License X

        #region LicenseXHelpFunctions

        /// <summary>
        /// Reads use_flexnet from HKLM under sRegDataPath. Any nonzero integer turns it on, and
        /// only then is license_file read into sLicenseFile. A missing key, a missing value or
        /// non-integer text leaves the result false. For example, use_flexnet 1 with a license_file
        /// value returns true and that path.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool UseFlexNet(ref string sLicenseFile)
        {
            int iValue = 0;
            bool bValue = false;
            // Cleared first, so every path that returns false also leaves the file name empty.
            sLicenseFile = "";

            try
            {
                // Opened read-only. An exception while opening is absorbed by the outer catch, and
                // the result stays false.
                RegistryKey oReg_LicenseXKey = Registry.LocalMachine.OpenSubKey(sRegDataPath, false);
                if (oReg_LicenseXKey != null)
                {
                    // GetValue returns the default 0 when the value is absent. ToString followed
                    // by Convert.ToInt32 accepts a DWORD or a numeric string, and any other text
                    // lands in the catch as 0.
                    try { iValue = Convert.ToInt32(oReg_LicenseXKey.GetValue("use_flexnet", 0).ToString()); }
                    catch { iValue = 0; }
                    // Any nonzero value counts as on, negative numbers included.
                    bValue = (iValue == 0) ? false : true;

                    if (bValue)
                    {
                        // The path is read only while the switch is on, so a license_file value
                        // left in the key is ignored when use_flexnet is 0.
                        try { sLicenseFile = oReg_LicenseXKey.GetValue("license_file", "").ToString(); }
                        catch { sLicenseFile = ""; }
                    }
                    oReg_LicenseXKey.Close();
                }
            }
            catch { }

            return bValue;
        }
        #endregion

        /// <summary>
        /// Delegates to the back end chosen in Init. With the default constructor and no Init call,
        /// m_bUseFlexNet is false, so the PWLicenseManager3 path runs with empty product fields.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool ShowLicenseForm(ref string err_msg)
        {
            bool bHasLicense = false;
            // On the License path no form is shown. The method checks the license back in, checks
            // it out again and reports the outcome in err_msg.
            if (m_bUseFlexNet) bHasLicense = ShowLicenseForm_WithLicenseObj(ref err_msg);
            else bHasLicense = ShowLicenseForm_WithLicenseX(ref err_msg);
            return bHasLicense;
        }

        /// <summary>
        /// Interactive check. On the PWLicenseManager3 path, a missing local license can open an
        /// activation form. On the License path the product is checked out and the object is kept.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool CheckForLicense(ref string err_msg)
        {
            bool bHasLicense = false;
            if (m_bUseFlexNet) bHasLicense = CheckForLicense_WithLicenseObj(ref err_msg);
            else bHasLicense = CheckForLicense_WithLicenseX(false, ref err_msg);
            return bHasLicense;
        }

        /// <summary>
        /// Same routing as CheckForLicense, but the PWLicenseManager3 path is told not to open any
        /// form. The License path never opens one in either method.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool CheckForLicenseSilent(ref string err_msg)
        {
            bool bHasLicense = false;
            if (m_bUseFlexNet) bHasLicense = CheckForLicense_WithLicenseObj(ref err_msg);
            else bHasLicense = CheckForLicense_WithLicenseX(true, ref err_msg);
            return bHasLicense;
        }

        /// <summary>
        /// On the License path this only acts while mLicenseObj is set, that is after a
        /// CheckForLicense call has created it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ReturnFloatingLicense()
        {
            if (m_bUseFlexNet) ReturnFloatingLicense_WithLicenseObj();
            else ReturnFloatingLicense_WithLicenseX();
        }

        #region LicenseXFunctions

        #region Activate LicenseX

        /// <summary>
        /// Reads three settings from HKLM under sRegDataPath. The defaults false, 15000 and
        /// "localhost" are set first and stay in place when the key or a value is missing. For
        /// example, acquire_timeout 90000 becomes 15000, 0 is kept, and a hostname rejected by
        /// ValidateIPAddress becomes "localhost".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void GetLicenseXInitValues(ref bool use_flexnet, ref int acquire_timeout, ref string hostname)
        {
            use_flexnet = false;
            // Default timeout, also used whenever the stored value is unreadable or out of range.
            acquire_timeout = 15000;
            hostname = "localhost";

            try
            {
                RegistryKey oReg_LicenseXKey = Registry.LocalMachine.OpenSubKey(sRegDataPath, false);
                if (oReg_LicenseXKey != null)
                {
                    int val = 0;
                    string s_val;

                    try { val = Convert.ToInt32(oReg_LicenseXKey.GetValue("use_flexnet", 0).ToString()); }
                    catch { val = 0; }
                    use_flexnet = (val == 0) ? false : true;

                    // Read as an integer the same way as use_flexnet. Non-numeric text falls back
                    // to 15000.
                    try { val = Convert.ToInt32(oReg_LicenseXKey.GetValue("acquire_timeout", 15000).ToString()); }
                    catch { val = 15000; }
                    // A value outside 0..60000 resets to the default rather than to the nearest
                    // bound, so -1 and 60001 both give 15000.
                    if (val < 0) val = 15000;
                    if (val > 60000) val = 15000;
                    acquire_timeout = val;

                    try
                    {
                        // The "localhost" default covers a missing value. Text that
                        // Uri.CheckHostName does not classify as DNS, IPv4 or IPv6 is replaced on
                        // the next line.
                        s_val = oReg_LicenseXKey.GetValue("hostname", "localhost").ToString();
                        if (!ValidateIPAddress(s_val)) s_val = "localhost";
                    }
                    catch { s_val = "localhost"; }
                    // Even after a failed read this receives a usable host, because every catch
                    // above supplies a default.
                    hostname = s_val;

                    oReg_LicenseXKey.Close();
                }
            }
            catch { }
        }

        /// <summary>
        /// Accepts DNS names and IPv4 or IPv6 literals. Basic and Unknown results from
        /// Uri.CheckHostName, such as for an empty string or text with spaces, return false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private static bool ValidateIPAddress(string ipAddress)
        {
            UriHostNameType type = Uri.CheckHostName(ipAddress);
            if (type == UriHostNameType.Dns) return true;
            if ((type == UriHostNameType.IPv4) || (type == UriHostNameType.IPv6)) return true;
            return false;
        }
        #endregion
        #region LicenseX LicenseActivation

        /// <summary>
        /// Opens the activation form whatever the current license state is. It then reports whether
        /// a valid local license for mProduct exists afterwards. err_msg is written only when the
        /// manager object is null.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool ShowLicenseForm_WithLicenseX(ref string err_msg)
        {
            PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3 mPWLicMgr = new PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3();
            if (mPWLicMgr == null) { err_msg = "License manager creation failed."; return false; }

            bool use_flexnet = false;
            int acquire_timeout = 0;
            string hostname = "localhost";
            // Only hostname and acquire_timeout are used here. The use_flexnet value read
            // alongside them does not affect this method.
            GetLicenseXInitValues(ref use_flexnet, ref acquire_timeout, ref hostname);

            // AccessPass2 is set before any other manager call. Each method that creates a
            // PWLicenseManager3 follows this order.
            mPWLicMgr.AccessPass2 = PWLicenseManager_Lib.License_Tormebex.liLicenseKey;
            // The value returned by the form call is ignored. The local check on the next line
            // alone decides the result.
            mPWLicMgr.LicenseActivateForm(hostname, mProduct, 90, mInfoText, !m_bGermanLng, acquire_timeout, mVerSub, mHelpFile, true, 0);
            bool bLicense = mPWLicMgr.CheckLocalLicenseExistsAndValid(mProduct);
            mPWLicMgr = null;
            return bLicense;
        }

        /// <summary>
        /// Works in steps. A valid local license returns true at once. Otherwise, with use_flexnet
        /// on, a silent activation runs first and the form follows only if it failed and silent is
        /// false. With use_flexnet off, only the form can be shown, and only when not silent. A
        /// silent call with no local license therefore returns false without any UI.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool CheckForLicense_WithLicenseX(bool silent, ref string err_msg)
        {
            bool b_activated = false;
            // Cleared at the start, so a false result from a failed activation comes with an empty
            // message. Only a null manager sets text.
            err_msg = "";

            PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3 mPWLicMgr = new PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3();
            if (mPWLicMgr == null) { err_msg = "License manager creation failed."; return false; }
            mPWLicMgr.AccessPass2 = PWLicenseManager_Lib.License_Tormebex.liLicenseKey;
            // The fast path: with a valid local license, no registry read and no host contact
            // happens.
            b_activated = mPWLicMgr.CheckLocalLicenseExistsAndValid(mProduct);

            if (!b_activated)
            {
                bool use_flexnet = false;
                int acquire_timeout = 0;
                string hostname = "localhost";
                // Settings are read only when the local check failed, so the registry is untouched
                // on the fast path.
                GetLicenseXInitValues(ref use_flexnet, ref acquire_timeout, ref hostname);

                if (use_flexnet)
                {
                    // Only the silent use_flexnet branch uses this suffixed copy. The form in the
                    // else branch below receives mInfoText unchanged.
                    string info_text = mInfoText + "[:1111]";
                    // Contacts hostname with the registry timeout. Its own return value is
                    // ignored, and the check that follows decides.
                    mPWLicMgr.LicenseActivateSilent(hostname, mProduct, 90, info_text, !m_bGermanLng, acquire_timeout, mVerSub);

                    b_activated = mPWLicMgr.CheckLocalLicenseExistsAndValid(mProduct);
                    if (!b_activated && !silent)
                    {
                        // Runs only after the silent attempt failed and the caller allows UI, and
                        // it passes the same suffixed info text.
                        mPWLicMgr.LicenseActivateForm(hostname, mProduct, 90, info_text, !m_bGermanLng, acquire_timeout, mVerSub, mHelpFile, true, 0);
                    }
                }
                else if (!silent)
                {
                    mPWLicMgr.LicenseActivateForm(hostname, mProduct, 90, mInfoText, !m_bGermanLng, acquire_timeout, mVerSub, mHelpFile, true, 0);
                }

                // Rechecked after whichever step ran, so the result reflects the local state that
                // the silent activation or the form left behind.
                b_activated = mPWLicMgr.CheckLocalLicenseExistsAndValid(mProduct);
            }
            return b_activated;
        }

        /// <summary>
        /// Does nothing unless the registry use_flexnet value is on and a valid local license
        /// exists. In that case it returns the license silently to the configured host, with the
        /// same suffixed info text used for silent activation.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ReturnFloatingLicense_WithLicenseX()
        {
            bool use_flexnet = false;
            int acquire_timeout = 0;
            string hostname = "localhost";
            // Read fresh from the registry on every call rather than taken from m_bUseFlexNet.
            GetLicenseXInitValues(ref use_flexnet, ref acquire_timeout, ref hostname);

            if (use_flexnet)
            {
                PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3 mPWLicMgr = new PWLicenseManager_Lib.PWLicenseManager3.PWLicenseManager3();
                if (mPWLicMgr == null) return;
                mPWLicMgr.AccessPass2 = PWLicenseManager_Lib.License_Tormebex.liLicenseKey;

                // Without a valid local license nothing is sent, so calling this before any
                // activation has no effect.
                bool b_activated = mPWLicMgr.CheckLocalLicenseExistsAndValid(mProduct);
                if (b_activated)
                {
                    string info_text = mInfoText + "[:1111]";
                    mPWLicMgr.LicenseReturnSilent(hostname, mProduct, info_text, !m_bGermanLng, acquire_timeout);
                }
            }
        }
        #endregion
        #endregion

        #region LicenseSolidLineFunctions

        #region LicenseObj LicenseActivation

        /// <summary>
        /// Only drops the reference. A check-in has to happen beforehand, which is what
        /// ShowLicenseForm_WithLicenseObj and ReturnFloatingLicense_WithLicenseObj do before
        /// calling it.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void DeleteLicenseObj()
        {
            if (mLicenseObj != null)
            {
                mLicenseObj = null;
            }
        }

        /// <summary>
        /// Builds and initializes a License object from LicenseFile only when none is held. A
        /// constructor exception puts its message into err_msg and returns false. A nonzero
        /// Initialize code, for example 3, gives "Initialize for LicenseFile failed, error# 3" and
        /// discards the object, so the next call starts fresh.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool CreateLicenseObj(ref string err_msg)
        {
            bool b_obj_ok = false;
            err_msg = "";

            // With use_flexnet off this back end is never used, and the guard reports that instead
            // of creating an object.
            if (!m_bUseFlexNet) { err_msg = "Flexnet license manager is not in use."; return b_obj_ok; }

            if (mLicenseObj == null)
            {
                // LicenseFile is whatever UseFlexNet read during Init, and may be empty if
                // license_file was missing.
                try { mLicenseObj = new SolidLine.License(LicenseFile); }
                catch (Exception e) { err_msg = e.Message; return b_obj_ok; }

                // Initialize reports success as zero. Any other value is treated as failure.
                int iRet = mLicenseObj.Initialize();
                if (iRet != 0)
                {
                    err_msg = string.Format("Initialize for LicenseFile failed, error# {0}", iRet);
                    this.DeleteLicenseObj();
                }
                else
                {
                    b_obj_ok = true;
                }
            }
            return b_obj_ok;
        }

        /// <summary>
        /// Releases any held license, checks out again, and puts a result text into err_msg instead
        /// of showing a form. For example, product "Tool", version "1.2.3" and a successful
        /// checkout give "Tool\n1.2.3\nSuccess" followed by a newline and the expiry text from
        /// CheckForNewVersion.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool ShowLicenseForm_WithLicenseObj(ref string err_msg)
        {
            err_msg = "";

            if (!m_bUseFlexNet) { err_msg = "Flexnet license manager is not in use."; return false; }

            // Checking in and dropping the object first makes the checkout below start with a
            // newly created License object.
            if (mLicenseObj != null)
            {
                mLicenseObj.CheckIn(mProduct);
                DeleteLicenseObj();
            }

            // Its error text lands in err_msg and is copied into the summary only when the
            // checkout failed.
            bool bHasLicense = CheckForLicense_WithLicenseObj(ref err_msg);
            string s_new_err = mProduct + "\n" + mVer + "\n";
            if (bHasLicense) s_new_err += "Success";
            else s_new_err += "Failed\n" + err_msg;
            err_msg = s_new_err;

            string sCurrVersion = "";
            string sCurrExpDate = "";
            string sErrUpdate = "";
            // The query always targets "localhost" and mVerSub. Both outcomes append sCurrExpDate,
            // so the returned bool does not change the text.
            if (PWLicenseManager_Lib.LicenseControl.CheckForNewVersion("localhost", mProduct, mVerSub, ref sCurrVersion, ref sCurrExpDate, ref sErrUpdate))
            {
                err_msg += "\n" + sCurrExpDate;
            }
            else
            {
                err_msg += "\n" + sCurrExpDate;
            }

            return bHasLicense;
        }

        /// <summary>
        /// Creates the License object if needed and checks out mProduct at version mVerSub. A
        /// nonzero CheckOut code puts the object's last error text into err_msg. The object stays
        /// in mLicenseObj afterwards, so ReturnFloatingLicense can check the product back in.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool CheckForLicense_WithLicenseObj(ref string err_msg)
        {
            bool activated = false;
            err_msg = "";

            if (!m_bUseFlexNet) { err_msg = "Flexnet license manager is not in use."; return false; }

            bool bLicense_ok = CreateLicenseObj(ref err_msg);
            if (!bLicense_ok) return activated;

            // Zero from CheckOut means the product is checked out. Any other code is read as
            // failure.
            int iRet = mLicenseObj.CheckOut(mProduct, mVerSub);
            if (iRet != 0) err_msg = mLicenseObj.GetLastError();
            else activated = true;

            return activated;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        private void ReturnFloatingLicense_WithLicenseObj()
        {
            // Acts only while a License object is held. A second call finds mLicenseObj null and
            // does nothing.
            if (!m_bUseFlexNet) return;
            if (mLicenseObj != null)
            {
                // Checked in before the reference is dropped, because DeleteLicenseObj itself only
                // nulls the field.
                mLicenseObj.CheckIn(mProduct);
                string err;
                err = mLicenseObj.GetLastError();
                DeleteLicenseObj();
            }
        }
        #endregion

        /// <summary>
        /// Read-only view of the path that UseFlexNet stored during Init. CreateLicenseObj passes
        /// it to the License constructor.
        /// </summary>
        public string LicenseFile
        {
            [MethodImpl(MethodImplOptions.NoInlining)]
            get
            {
                return m_sLicenseFile;
            }
        }

        #endregion

        #endregion

        #region Constructor/Destructor

        // Constructor
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DraveTra()
        {
            // Leaves m_bUseFlexNet false and all strings empty. Init must be called before the
            // license methods or the path helpers rely on product data.
            m_bGermanLng = true;
            mProduct = "";
            mVer = "";
            mVerSub = "";
            mInfoText = "";
            mHelpFile = "";
            sRegEntryPath = "";
            sRegDataPath = "";
            m_sLicenseFile = "";
        }

        // Constructor 
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DraveTra(bool bGermanLng, string sProductName, string sVersionText, string sInfoText, string sHelpFileName)
        {
            // Resetting first means Init starts from the same state as after the default
            // constructor. Init then replaces the language flag with the argument.
            m_bGermanLng = true;
            mProduct = "";
            mVer = "";
            mVerSub = "";
            mInfoText = "";
            mHelpFile = "";
            sRegEntryPath = "";
            sRegDataPath = "";
            m_sLicenseFile = "";

            Init(bGermanLng, sProductName, sVersionText, sInfoText, sHelpFileName);
        }
        #endregion

        #region General Methods

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void Init(bool bGermanLng, string sProductName, string sVersionText, string sInfoText, string sHelpFileName)
        {
            m_bGermanLng = bGermanLng;
            mInfoText = sInfoText;
            mHelpFile = sHelpFileName;
            mVer = sVersionText;
            // Derived from the product name as passed, before any ".exe" is cut off. It has to be
            // set before UseFlexNet reads from it on the next line.
            sRegDataPath = GetVersionName(sProductName);

            // The back-end choice and the license file are fixed here. Registry changes made later
            // take effect only if Init is called again.
            m_bUseFlexNet = UseFlexNet(ref m_sLicenseFile);
            if (m_bUseFlexNet)
            {
                // Cuts at the last ".exe", so "Tool.exe" gives "Tool" and "a.exe.b" gives "a".
                if (sProductName.Contains(".exe")) mProduct = sProductName.Substring(0, sProductName.LastIndexOf(".exe"));
                else mProduct = sProductName;

                string[] aVer = sVersionText.Split(new char[] { '.' });
                // Keeps major and minor only, so "3.2.1.B" gives "3.2". A version with no dot is
                // used whole.
                if (aVer.GetLength(0) >= 2) mVerSub = aVer[0] + "." + aVer[1];
                else mVerSub = sVersionText;
            }
            else
            {
                mProduct = sProductName;
                mVerSub = sVersionText;
            }
            // Built from mProduct after the optional cut. With use_flexnet off, "Tool.exe" keeps
            // its extension and gives the default root plus "\Tool.exe", while with it on the
            // subkey ends in "\Tool".
            sRegEntryPath = GetRegEntry(mProduct);
        }

        /// <summary>
        /// Blocks the caller until the process exits and returns its exit code. It returns -1 when
        /// the process cannot be started.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private int HelpStartApp(string lpApplicationName, string lpCommandLine)
        {
            // Any exception ends as -1, including the null reference that follows when
            // Process.Start returns no process object. Callers therefore cannot tell a start
            // failure from a child that itself exited with -1.
            try
            {
                using (Process process = Process.Start(lpApplicationName, lpCommandLine))
                {
                    process.WaitForExit();
                    // Read inside the using block, because the exit code is no longer available
                    // once the process object is disposed.
                    return process.ExitCode;
                }
            }
            catch { return -1; }
        }

        /// <summary>
        /// Product-specific key under the vendor root. "rw", "busprint" and "machinedrawing" names
        /// (prefix, case ignored) use the root itself. Other names append the part before the first
        /// '_'. For example, "Tool_A" gives "SOFTWARE\WellaLia\Tool".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private string GetRegEntry(string product)
        {
            // An empty name gives an empty path. IsValidSWXVersion treats that as unset and
            // rebuilds it.
            if (string.IsNullOrEmpty(product)) return "";
            string res = GetVersionName(product);

            // The prefix test compares case-insensitively at position 0, so "RW_Tool" and "rwTool"
            // both stop here without adding a subfolder.
            if (product.IndexOf("rw", System.StringComparison.InvariantCultureIgnoreCase) == 0) return res;
            if (product.IndexOf("busprint", System.StringComparison.InvariantCultureIgnoreCase) == 0) return res;

            if (product.IndexOf("machinedrawing", System.StringComparison.InvariantCultureIgnoreCase) == 0) return res;
            string[] aProdName = product.Split(new char[] { '_' });
            if (aProdName.GetLength(0) == 0) return "";
            // A name with no '_' is used whole, so "Tool" gives the default root plus "\Tool".
            return res + @"\" + aProdName[0];
        }

        /// <summary>
        /// Maps a product name to an HKLM settings key by case-insensitive prefix. Three prefixes
        /// have their own keys, and every other name shares the default vendor key. The tests run
        /// in the order shown and the first match wins. An empty or null name gives "".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private string GetVersionName(string product)
        {
            if (string.IsNullOrEmpty(product)) return "";

            if (product.IndexOf("rw", System.StringComparison.InvariantCultureIgnoreCase) == 0) return "RW";
            if (product.IndexOf("busprint", System.StringComparison.InvariantCultureIgnoreCase) == 0) return "SOFTWARE\\SolidLine";
            if (product.IndexOf("machinedrawing", System.StringComparison.InvariantCultureIgnoreCase) == 0) return "MachineDrawingSw2010";
            return "SOFTWARE\\WellaLia";
        }

        /// <summary>
        /// Returns true whenever the version contains a 'B' in any case, even if no date can be
        /// read. The expiry flag is set only when the fourth to sixth dot-separated parts parse as a date.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsBetaVersion(out bool bBeta_has_expired)
        {
            bBeta_has_expired = false;

            if (!string.IsNullOrWhiteSpace(mVer))
            {
                if (mVer.ToUpper().Contains("B"))
                {
                    // Splits on dots only after a 'B' is found anywhere in the version, so
                    // "1.2.3B" counts as beta even with its three parts.
                    string[] aVer = mVer.Split(new char[] { '.' });
                    // With fewer than four parts there is no date to read, and the method returns
                    // true with the flag still false.
                    if (aVer.GetLength(0) >= 4)
                    {
                        // Rejoins the parts from index 3 onward, at most three of them. A version
                        // of exactly four parts yields a single part, which cannot match the
                        // three-part format and is caught below.
                        string sBetaDate = string.Join(".", aVer, 3, Math.Min(3, aVer.Length - 3));
                        if (!string.IsNullOrWhiteSpace(sBetaDate))
                        {
                            try
                            {
                                // Exact "yy.MM.dd" in the invariant culture, so every part needs
                                // two digits. A one-digit part throws, and the catch leaves the
                                // flag false.
                                DateTime dtBeta = DateTime.ParseExact(sBetaDate, "yy.MM.dd", CultureInfo.InvariantCulture);
                                DateTime dtToday = DateTime.Now;
                                if (dtToday > dtBeta)
                                {
                                    TimeSpan ts = dtToday - dtBeta;
                                    // TimeSpan.Days counts whole days only, so 60 days and some
                                    // hours past the parsed date still counts as not expired,
                                    // while 61 days sets the flag.
                                    if (ts.Days > 60)
                                    {
                                        bBeta_has_expired = true;
                                    }
                                }
                            }
                            catch
                            {
                            }
                        }
                    }
                    // Returned whether or not a date was parsed. Only the out flag depends on the
                    // date.
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Three outcomes. A host year inside [iMinVersion, iMaxVersion] returns true with the
        /// default oErr. A host year above the maximum, or more than three below the minimum,
        /// returns false with a stop message. One to three years below the minimum returns true
        /// with an information message and, when not silent, can show a dialog. oErr holds title,
        /// text, minimum, maximum, icon code and button code in that order.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsValidSWXVersion(SldWorks oSWApp, int iMinVersion, int iMaxVersion, out object[] oErr, string sNameProduct = "", bool silent = true)
        {
            // Default returned for a null app and for an in-range host: empty strings and -1
            // codes.
            oErr = new object[6] { "", "", -1, -1, -1, -1 };
            if (oSWApp == null) return false;

            string[] aSWRev = oSWApp.RevisionNumber().Split(new char[] { '.' });
            // The first revision part plus 1992 gives the host year, for example revision "28.1.0"
            // gives 28 + 1992 = 2020. A non-numeric first part throws out of this method.
            int iSWVersion = (Convert.ToInt16(aSWRev[0]) + 1992);

            if ((iSWVersion >= iMinVersion) && (iSWVersion <= iMaxVersion))
                return true;

            // For minimum 2018 and maximum 2022, a host of 2023 or 2014 ends here, while 2015
            // through 2017 pass to the information case below.
            if ((iSWVersion > iMaxVersion) || (iSWVersion < (iMinVersion - 3)))
            {
                oErr = new object[6] { "Product version not allowed", string.Format("Only {0} versions {1}-{2} supported!", sNameProduct, iMinVersion, iMaxVersion), iMinVersion, iMaxVersion, (int)swMessageBoxIcon_e.swMbStop, (int)swMessageBoxBtn_e.swMbOk };
                if (!silent)
                {
                    // SendMsgToUser2 receives only the text and the icon and button codes. The
                    // title in oErr[0] is not shown here.
                    if (oErr != null) oSWApp.SendMsgToUser2((string)oErr[1], (int)oErr[4], (int)oErr[5]);
                }
                return false;
            }

            // Reached only when the host is one to three years below iMinVersion. The method still
            // returns true, with the information message in oErr.
            oErr = new object[6] { "Product version not tested: " + sNameProduct, string.Format("Only {0} versions {1}-{2} guaranteed by Vendor Support!", sNameProduct, iMinVersion, iMaxVersion), iMinVersion, iMaxVersion, (int)swMessageBoxIcon_e.swMbInformation, (int)swMessageBoxBtn_e.swMbOk };
            if (!silent)
            {
                bool bSkipVersionCheck = false;
                int val = 0;
                try
                {
                    // Falls back to a path built from the product name plus ".exe" when Init left
                    // it empty, so a name without '_' keeps the extension in the subkey. The
                    // result is stored in the field for later calls.
                    if (string.IsNullOrEmpty(sRegEntryPath)) sRegEntryPath = GetRegEntry(sNameProduct + ".exe");
                    // Opened writable under HKCU. If the key is missing, VersionCheck reads as 0,
                    // the dialog shows on every call, and the checkbox cannot be stored.
                    RegistryKey soft_reg_key = Registry.CurrentUser.OpenSubKey(sRegEntryPath, true);
                    val = 0;
                    if (soft_reg_key != null)
                    {
                        try
                        {
                            val = Convert.ToInt32(soft_reg_key.GetValue("VersionCheck", 0).ToString());
                        }
                        catch
                        {
                            val = 0;
                        }
                    }
                    // A nonzero VersionCheck suppresses the dialog altogether. The checkbox below
                    // is what writes it.
                    bSkipVersionCheck = (val == 0) ? false : true;
                    if (!bSkipVersionCheck)
                    {
                        try
                        {
                            // These calls throw once windows already exist in the process, so
                            // failures are ignored and the dialog is shown anyway.
                            Application.EnableVisualStyles();
                            Application.SetCompatibleTextRenderingDefault(false);
                        }
                        catch { }

                        // The checkbox starts unchecked, because this branch runs only while
                        // bSkipVersionCheck is false.
                        MessageForm dlg_info = new MessageForm((string)oErr[0], (string)oErr[1], true, bSkipVersionCheck, MessageBoxButtons.OK);
                        if (dlg_info.ShowDialog() == DialogResult.OK)
                        {
                            // The checkbox is stored only when the dialog closes with OK, as 1 for
                            // checked and 0 otherwise. Any other result leaves VersionCheck as it
                            // was.
                            bSkipVersionCheck = dlg_info.CheckboxChecked;
                            if (soft_reg_key != null)
                            {
                                try
                                {
                                    soft_reg_key.SetValue("VersionCheck", bSkipVersionCheck ? 1 : 0);
                                }
                                catch { }
                            }
                        }
                        dlg_info.Dispose();
                    }
                    // The key opened above is closed here whether or not the dialog ran.
                    if (soft_reg_key != null) soft_reg_key.Close();
                }
                catch { }
            }
            return true;
        }

        /// <summary>
        /// Compares against the year form from GetSWXVersion, so the argument must be a year such
        /// as 2020, not the revision major 28. A null app returns false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsSWXVersion(SldWorks oSWApp, int version)
        {
            if (oSWApp == null) return false;
            int iSWXVersion = GetSWXVersion(oSWApp);
            if (iSWXVersion == version) return true;
            return false;
        }

        /// <summary>
        /// Returns -1 for a null app. Otherwise it returns the first revision part plus 1992, the
        /// same year form used by IsValidSWXVersion and GetSWXBackgroundColor.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public int GetSWXVersion(SldWorks oSWApp)
        {
            if (oSWApp == null) return -1;
            string[] aSWRev = oSWApp.RevisionNumber().Split(new char[] { '.' });
            int iSWXVersion = (Convert.ToInt16(aSWRev[0]) + 1992);
            return iSWXVersion;
        }

        /// <summary>
        /// Looks up a per-product data folder in a fixed order and always ends it with a backslash.
        /// The order is the product-named value under the HKLM root, then the same value under
        /// HKCU, then the HKLM DataPath value combined with the product name. True means a registry
        /// value supplied the folder, false means the default folder. Which of these steps run
        /// depends on which roots exist.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool GetDataPath(string sKeyNameProduct, out string sDataPath)
        {
            // The fallback is under CommonApplicationData. For example,
            // "C:\ProgramData\SOFTWARE\WellaLia\Tool\" after CheckString.
            string val_default_data_path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWARE\\WellaLia\\" + sKeyNameProduct;
            sDataPath = val_default_data_path;
            string val_data_path = "";
            string hklm_subkey = "";
            string hkcu_subkey = "";
            bool b_hklm_exists;
            bool b_hkcu_exists;
            // A flag is false when its key does not exist; the branches below then read only the
            // other key.
            GetRegistryReadOnly(out b_hklm_exists, out b_hkcu_exists, out hklm_subkey, out hkcu_subkey);

            if (b_hklm_exists && b_hkcu_exists)
            {
                // Any registry exception, such as denied access, goes straight to the default
                // folder with false, and the remaining sources are not tried.
                try
                {
                    val_data_path = "";
                    // Registry.GetValue takes the full key name from GetRegistryReadOnly. The ""
                    // default makes a missing value read as empty, and whitespace-only text is
                    // treated as missing, so the lookup moves on to the next source.
                    val_data_path = Convert.ToString(Registry.GetValue(hklm_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }

                    val_data_path = "";
                    val_data_path = Convert.ToString(Registry.GetValue(hkcu_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }

                    val_data_path = "";
                    // When DataPath is absent, GetValue returns the given ProgramData root as its
                    // default. This step then succeeds and returns true with the product folder
                    // under that root, the same folder as the fallback.
                    val_data_path = sDataPath = Convert.ToString(Registry.GetValue(hklm_subkey, "DataPath", (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWARE\\WellaLia")));
                    // Path.Combine adds the product folder, so DataPath "D:\Data" with product
                    // "Tool" gives "D:\Data\Tool\" after CheckString.
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(Path.Combine(val_data_path, sKeyNameProduct)); return true; }
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                catch (System.Exception)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
            }
            else if (b_hklm_exists && !b_hkcu_exists)
            {
                try
                {
                    val_data_path = "";
                    // Without an HKCU root, the HKLM product value and then DataPath are the only
                    // sources tried.
                    val_data_path = Convert.ToString(Registry.GetValue(hklm_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }

                    val_data_path = "";
                    val_data_path = sDataPath = Convert.ToString(Registry.GetValue(hklm_subkey, "DataPath", (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWARE\\WellaLia")));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(Path.Combine(val_data_path, sKeyNameProduct)); return true; }
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                catch (System.Exception)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
            }
            else if (!b_hklm_exists && b_hkcu_exists)
            {
                try
                {
                    val_data_path = "";
                    // Only the product-named value is read here. No DataPath value is consulted
                    // under HKCU.
                    val_data_path = Convert.ToString(Registry.GetValue(hkcu_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                catch (System.Exception)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
            }
            else
            {
                if (!b_hklm_exists && !b_hkcu_exists)
                {
                    // With neither root present no registry read happens, and the default folder
                    // comes back with false.
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                return false;
            }
        }

        /// <summary>
        /// Same lookup as GetDataPath, but under the SolidLine root instead of WellaLia.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool GetDataPath2(string sKeyNameProduct, out string sDataPath)
        {
            // Default folder for the second root, returned with false whenever no registry value
            // applies.
            string val_default_data_path = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWARE\\SolidLine\\" + sKeyNameProduct;
            sDataPath = val_default_data_path;
            string val_data_path = "";
            string hklm_subkey = "";
            string hkcu_subkey = "";
            bool b_hklm_exists;
            bool b_hkcu_exists;
            // Same four-way branch on which roots exist as in GetDataPath, with the same order of
            // sources.
            GetRegistryReadOnly2(out b_hklm_exists, out b_hkcu_exists, out hklm_subkey, out hkcu_subkey);

            if (b_hklm_exists && b_hkcu_exists)
            {
                try
                {
                    val_data_path = "";
                    // Read first, so a product value under HKLM wins over the same value under
                    // HKCU.
                    val_data_path = Convert.ToString(Registry.GetValue(hklm_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }

                    val_data_path = "";
                    val_data_path = Convert.ToString(Registry.GetValue(hkcu_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }

                    val_data_path = "";
                    // A missing DataPath value again yields the ProgramData default, so this step
                    // returns true with the product folder appended.
                    val_data_path = sDataPath = Convert.ToString(Registry.GetValue(hklm_subkey, "DataPath", (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWare\\SolidLine")));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(Path.Combine(val_data_path, sKeyNameProduct)); return true; }
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                catch (System.Exception)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
            }
            else if (b_hklm_exists && !b_hkcu_exists)
            {
                try
                {
                    val_data_path = "";
                    val_data_path = Convert.ToString(Registry.GetValue(hklm_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }

                    val_data_path = "";
                    val_data_path = sDataPath = Convert.ToString(Registry.GetValue(hklm_subkey, "DataPath", (Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWare\\SolidLine")));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(Path.Combine(val_data_path, sKeyNameProduct)); return true; }
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                catch (System.Exception)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
            }
            else if (!b_hklm_exists && b_hkcu_exists)
            {
                try
                {
                    val_data_path = "";
                    // HKCU-only case: one value decides between true and the default folder.
                    val_data_path = Convert.ToString(Registry.GetValue(hkcu_subkey, sKeyNameProduct, ""));
                    if (val_data_path.Trim().Length > 0) { sDataPath = CheckString(val_data_path); return true; }
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                catch (System.Exception)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
            }
            else
            {
                if (!b_hklm_exists && !b_hkcu_exists)
                {
                    sDataPath = CheckString(val_default_data_path);
                    return false;
                }
                return false;
            }
        }

        /// <summary>
        /// Appends one backslash only when it is absent, so "C:\Data" becomes "C:\Data\" and
        /// "C:\Data\" is unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private string CheckString(string str)
        {
            if (!str.EndsWith("\\")) return str + "\\";
            return str;
        }

        /// <summary>
        /// Returns the full key names, such as "HKEY_LOCAL_MACHINE\SOFTWARE\WellaLia", in the form
        /// Registry.GetValue expects. Convert.ToString of a missing key gives "", and its flag is
        /// false.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void GetRegistryReadOnly(out bool b_hklm_exists, out bool b_hkcu_exists, out string hklm_subkey, out string hkcu_subkey)
        {
            RegistryKey HKLM = Registry.LocalMachine;
            RegistryKey HKCU = Registry.CurrentUser;

            hklm_subkey = "";
            hkcu_subkey = "";

            try
            {
                // Only the key's name is kept; the key itself is closed again.
                RegistryKey hklm_key = HKLM.OpenSubKey("SOFTWARE\\WellaLia");
                hklm_subkey = Convert.ToString(hklm_key);
                b_hklm_exists = hklm_key != null;
                if (hklm_key != null) hklm_key.Close();
            }
            catch (System.Exception)
            {
                hklm_subkey = "";
                b_hklm_exists = false;
            }

            try
            {
                // HKCU is probed in its own try, so a failure on one hive does not hide the other.
                RegistryKey hkcu_key = HKCU.OpenSubKey("SOFTWARE\\WellaLia");
                hkcu_subkey = Convert.ToString(hkcu_key);
                b_hkcu_exists = hkcu_key != null;
                if (hkcu_key != null) hkcu_key.Close();
            }
            catch (System.Exception)
            {
                hkcu_subkey = "";
                b_hkcu_exists = false;
            }
        }

        /// <summary>
        /// Same probe as GetRegistryReadOnly, against the second vendor root. GetDataPath2 and
        /// SetDataPath2 use the full key names it returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void GetRegistryReadOnly2(out bool b_hklm_exists, out bool b_hkcu_exists, out string hklm_subkey, out string hkcu_subkey)
        {
            RegistryKey HKLM = Registry.LocalMachine;
            RegistryKey HKCU = Registry.CurrentUser;

            hklm_subkey = "";
            hkcu_subkey = "";

            try
            {
                RegistryKey hklm_key = HKLM.OpenSubKey("SOFTWARE\\SolidLine");
                hklm_subkey = Convert.ToString(hklm_key);
                b_hklm_exists = hklm_key != null;
                if (hklm_key != null) hklm_key.Close();
            }
            catch (System.Exception)
            {
                hklm_subkey = "";
                b_hklm_exists = false;
            }

            try
            {
                RegistryKey hkcu_key = HKCU.OpenSubKey("SOFTWARE\\SolidLine");
                hkcu_subkey = Convert.ToString(hkcu_key);
                b_hkcu_exists = hkcu_key != null;
                if (hkcu_key != null) hkcu_key.Close();
            }
            catch (System.Exception)
            {
                hkcu_subkey = "";
                b_hkcu_exists = false;
            }
        }

        /// <summary>
        /// Writes the product's data folder into the HKCU root, and refuses when the HKLM root
        /// already holds a non-empty value under the same name. Each refusal or failure shows a
        /// message box and returns false, and true means the HKCU write ran. An empty defaultValue
        /// becomes the ProgramData default folder, without the trailing backslash that GetDataPath
        /// adds when reading.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool SetDataPath(string sKeyNameProduct, string defaultValue)
        {
            if (defaultValue == "") defaultValue = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWARE\\WellaLia\\" + sKeyNameProduct;

            string hklm_subkey = "";
            string hkcu_subkey = "";
            bool b_hklm_exists;
            bool b_hkcu_exists;
            GetRegistryReadOnly(out b_hklm_exists, out b_hkcu_exists, out hklm_subkey, out hkcu_subkey);

            try
            {
                // Without the HKLM root, hklm_subkey is empty. Registry.GetValue then throws on
                // the invalid key name, and the empty catch lets the write go ahead.
                string val_data_path = Convert.ToString(Registry.GetValue(hklm_subkey, sKeyNameProduct, ""));
                if (!string.IsNullOrEmpty(val_data_path))
                {
                    MessageBox.Show("Connection into global registry Software\\WellaLia has already been established by a different computer program!\nConnection into registry Software\\WellaLia with write access coud not be established.");
                    return false;
                }
            }
            catch (System.Exception)
            {
            }

            // The HKCU root has to exist already. Without it hkcu_subkey is empty and no write is
            // attempted.
            if (b_hkcu_exists)
            {
                try
                {
                    // Stores a string value named after the product, which GetDataPath reads back
                    // as its second source when HKLM has none.
                    Registry.SetValue(hkcu_subkey, sKeyNameProduct, defaultValue);
                }
                catch (System.Exception e)
                {
                    MessageBox.Show("Connection into global registry Software\\WellaLia has failed because of the following reason:\n" + e.Message);
                    return false;
                }
            }
            else
            {
                MessageBox.Show("Connection into global registry Software\\WellaLia has failed and write access was refused!  Administration authorization is necessary for safety stop release product.");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Same checks, messages and write as SetDataPath, against the second root that
        /// GetDataPath2 reads back.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool SetDataPath2(string sKeyNameProduct, string defaultValue)
        {
            if (defaultValue == "") defaultValue = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\SOFTWARE\\SolidLine\\" + sKeyNameProduct;

            string hklm_subkey = "";
            string hkcu_subkey = "";
            bool b_hklm_exists;
            bool b_hkcu_exists;
            GetRegistryReadOnly2(out b_hklm_exists, out b_hkcu_exists, out hklm_subkey, out hkcu_subkey);

            try
            {
                // A non-empty HKLM value under this name blocks the HKCU write.
                string val_data_path = Convert.ToString(Registry.GetValue(hklm_subkey, sKeyNameProduct, ""));
                if (!string.IsNullOrEmpty(val_data_path))
                {
                    MessageBox.Show("Connection into global registry Software\\SolidLine has already been established by a different computer program!\nConnection into registry Software\\SolidLine with write access coud not be established.");
                    return false;
                }
            }
            catch (System.Exception)
            {
            }

            if (b_hkcu_exists)
            {
                try
                {
                    // A failure such as denied access is reported with the exception message and
                    // returns false.
                    Registry.SetValue(hkcu_subkey, sKeyNameProduct, defaultValue);
                }
                catch (System.Exception e)
                {
                    MessageBox.Show("Connection into global registry Software\\SolidLine has failed because of the following reason:\n" + e.Message);
                    return false;
                }
            }
            else
            {
                MessageBox.Show("Connection into global registry Software\\SolidLine has failed and write access was refused!  Administration authorization is necessary for safety stop release product.");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Asks SolidWorks for the loaded add-in under the given ProgID and sets its
        /// bReloadSplashScreen member through late binding. It returns false for a null app, for an
        /// add-in that is not loaded, and when the dynamic assignment throws, for example because
        /// the object has no such member.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool PWAddinManagerMarkReload(SldWorks oSWApp)
        {
            if (oSWApp != null)
            {
                object swAddInObj = oSWApp.GetAddInObject("SolidWorks.Addin.DraveTra");
                if (swAddInObj != null)
                {
                    try
                    {
                        ((dynamic)swAddInObj).bReloadSplashScreen = true;
                        return true;
                    }
                    catch (Exception)
                    {
                        return false;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Exports a registry key with reg.exe into a temporary .reg file, parses it with
        /// ConfigFileLoader, and writes each section's named entries into an INI file. String
        /// entries have each line trimmed and are joined with CRLF, and other kinds are copied as
        /// they are. A nonzero reg.exe exit also returns true but writes no INI file. False comes
        /// only from an exception.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool CreateINIFileFromRegistryPath(string sRegistryPath, string sINIFilename)
        {
            String sInFilename = String.Empty;

            try
            {
                // GetTempFileName creates an empty file. The /y switch lets reg.exe overwrite it
                // without asking.
                sInFilename = System.IO.Path.GetTempFileName();
                String cmd = "reg.exe";
                // Double quotes are stripped from the key path, because the path itself is wrapped
                // in quotes inside the argument string.
                String arguments = "export \"" + sInFilename + "\" \"" + sRegistryPath.Replace("\"", "") + "\" /y";

                // HelpStartApp waits for reg.exe to finish, so the file is complete before it is
                // parsed. -1 means reg.exe could not be started.
                int iRet = HelpStartApp(cmd, arguments);
                if (iRet == 0)
                {
                    ConfigFileLoader reg_file = new ConfigFileLoader(sInFilename);
                    IniFile ini_file = new IniFile();

                    foreach (KeyValuePair<string, Dictionary<string, ConfigEntry>> keySecVal in reg_file.GetSections())
                    {
                        foreach (KeyValuePair<string, ConfigEntry> keyValName in keySecVal.Value)
                        {
                            // Entries with an empty Section field are skipped, because that field
                            // supplies the INI key name.
                            if (!string.IsNullOrEmpty(keyValName.Value.Section))
                            {
                                if (keyValName.Value.ValueKind != "string")
                                {
                                    ini_file.Section(keySecVal.Key).Key(keyValName.Value.Section).Value(keyValName.Value.Value);
                                }
                                else
                                {
                                    string sNewContent = String.Empty;
                                    // For example, "a \r\n b\r\n" loses its trailing line break,
                                    // splits into "a \r" and " b", and each part is trimmed,
                                    // giving "a\r\nb".
                                    string content = keyValName.Value.Value.TrimEnd('\r', '\n');
                                    string[] arr_content = content.Split('\n');
                                    int iCount = arr_content.GetLength(0);
                                    for (int i = 0; i < iCount; i++)
                                    {
                                        sNewContent += arr_content[i].Trim();
                                        if (i < (iCount - 1)) sNewContent += "\r\n";
                                    }
                                    ini_file.Section(keySecVal.Key).Key(keyValName.Value.Section).Value(sNewContent);

                                }
                            }
                        }
                    }
                    // Runs only after every section has been added. An exception from it reaches
                    // the catch, which deletes the temporary file and returns false.
                    ini_file.Save(sINIFilename);
                }
                // The temporary file is deleted on the success path too, including when reg.exe
                // failed and nothing was parsed.
                System.IO.File.Delete(sInFilename);
            }
            catch
            {
                if (sInFilename != String.Empty) System.IO.File.Delete(sInFilename);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Returns a boxed Color: a blue-grey for host years 2006 and 2007, and a lighter neutral
        /// grey for every other year. A null app returns null.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public object GetSWXBackgroundColor(SldWorks oSWApp)
        {
            if (oSWApp == null) return null;
            // The year is turned into its string form, so the switch matches "2006" and "2007".
            string s_version = GetSWXVersion(oSWApp).ToString();

            switch (s_version)
            {
                case "2006":
                case "2007":
                    return Color.FromArgb(255, 227, 230, 234);
                default:
                    break;
            }

            return Color.FromArgb(255, 247, 247, 247);
        }

        /// <summary>
        /// Sets only the current thread's UI culture. "en" selects en-US, and any other language
        /// code selects de-DE. CurrentCulture, which governs number and date formatting, is left
        /// unchanged, and a null app throws.
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void ChangeCurrentLanguage(SldWorks oSWApp)
        {
            string sLang = oSWApp.GetCurrentLanguage();
            if (sLang == "en")
            {
                System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("en-US");

                System.Threading.Thread.CurrentThread.CurrentUICulture = ci;
            }
            else
            {
                System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("de-DE");

                System.Threading.Thread.CurrentThread.CurrentUICulture = ci;
            }
        }

        /// <summary>
        /// Maps a major version number to a release-year string through fixed ranges whose lower
        /// bounds are inclusive. For example, 4500 falls in 4400..4699 and gives "2010", and
        /// anything below 1500 returns "saopPoint".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetVersionYear(int majorVersion)
        {
            if (majorVersion < 1500)
                return "saopPoint";
            if (majorVersion >= 1500 && majorVersion < 1750)
                return "2000";
            if (majorVersion >= 1750 && majorVersion < 1950)
                return "2001";
            if (majorVersion >= 1950 && majorVersion < 2200)
                return "2002";
            if (majorVersion >= 2200 && majorVersion < 2500)
                return "2003";
            if (majorVersion >= 2500 && majorVersion < 2800)
                return "2004";
            if (majorVersion >= 2800 && majorVersion < 3100)
                return "2005";
            if (majorVersion >= 3100 && majorVersion < 3400)
                return "2006";
            if (majorVersion >= 3400 && majorVersion < 3800)
                return "2007";
            if (majorVersion >= 3800 && majorVersion < 4100)
                return "2008";
            if (majorVersion >= 4100 && majorVersion < 4400)
                return "2009";
            if (majorVersion >= 4400 && majorVersion < 4700)
                return "2010";
            if (majorVersion >= 4700 && majorVersion < 5000)
                return "2011";
            if (majorVersion >= 5000)
            {
                // majorVersion / 1000 is integer division before the conversion to double, so 6000
                // and 6999 both give 6.
                double d = majorVersion / 1000;
                if (Math.Abs(d % 1) <= (Double.Epsilon * 100))
                {
                    // Adds 7 to the thousands, so 6 gives "2013" and 14 gives "2021".
                    return "20" + ((int)(d + 7)).ToString();
                }
                else
                {
                    return "20" + ((int)(d + 1 + 7)).ToString();
                }
            }

            return "Not supported " + majorVersion.ToString() + " ... please send mail to support@vendor.example";
        }

        /// <summary>
        /// Turns a host major version and a "year/day" code into a service-pack label. The major
        /// picks a release band, and the year must be that release's year or the year before. The
        /// day then picks a label from half-open ranges tested top to bottom. Any other year, or a
        /// major outside 1500..14999, leaves "restricted". For example, 4500 with "2010/150" lands
        /// in 131..172 and returns "4".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetServicePack(int iMajorVersion, string sDateCode)
        {
            string sp = "restricted";
            // The code needs at least two integers separated by '/'. A missing part throws
            // IndexOutOfRangeException and non-numeric text throws FormatException, and neither is
            // caught here.
            string[] items = sDateCode.Split('/');
            int iYear = Convert.ToInt32(items[0]);
            int iDay = Convert.ToInt32(items[1]);

            //2000       1500 - 1750;
            if (iMajorVersion >= 1500 && iMajorVersion < 1750)
            {
                // Only year 2000 is graded by day in this band. A 2001 code always gives "less
                // than SP0".
                if (iYear == 2000)
                {
                    if ((iDay >= 122) && (iDay < 142))
                        sp = "0";
                    else if ((iDay >= 142) && (iDay < 177))
                        sp = "0";
                    else if ((iDay >= 177) && (iDay < 198))
                        sp = "1";
                    else if ((iDay >= 198) && (iDay < 219))
                        sp = "2";
                    else if ((iDay >= 219) && (iDay < 239))
                        sp = "3";
                    else if ((iDay >= 239) && (iDay < 246))
                        sp = "4";
                    else if ((iDay >= 246) && (iDay < 269))
                        sp = "5";
                    else if ((iDay >= 269) && (iDay < 317))
                        sp = "6";
                    else if ((iDay >= 317) && (iDay < 338))
                        sp = "7";
                    else if ((iDay >= 338) && (iDay < 354))
                        sp = "8";
                    else if (iDay >= 354)
                        sp = ">= 9";
                    else if (iDay < 122)
                        sp = "less than SP0";
                    else
                        sp = "Not supported !";
                }
                else if (iYear == 2001)
                {
                    sp = "less than SP0";
                }
            }
            //2001       1750 - 1950;
            else if (iMajorVersion >= 1750 && iMajorVersion < 1950)
            {
                // Year 2001 is the only graded year in this band. A code from any other year stays
                // "restricted".
                if (iYear == 2001)
                {
                    if ((iDay >= 37) && (iDay < 69))
                        sp = "0";
                    else if ((iDay >= 69) && (iDay < 87))
                        sp = "0";
                    else if ((iDay >= 87) && (iDay < 110))
                        sp = "1";
                    else if ((iDay >= 110) && (iDay < 142))
                        sp = "2";
                    else if ((iDay >= 142) && (iDay < 172))
                        sp = "3";
                    else if ((iDay >= 172) && (iDay < 201))
                        sp = "4";
                    else if ((iDay >= 201) && (iDay < 209))
                        sp = "5";
                    else if ((iDay >= 209) && (iDay < 236))
                        sp = "6";
                    else if ((iDay >= 236) && (iDay < 241))
                        sp = "7";
                    else if ((iDay >= 241) && (iDay < 282))
                        sp = "8";
                    else if ((iDay >= 282) && (iDay < 289))
                        sp = ">= 9";
                    else if (iDay >= 289)
                        sp = "> 9";
                    else if (iDay < 37)
                        sp = "less than SP0";
                    else
                        sp = "Not supported !";
                }
            }
            //2002       1950 - 2200;
            else if (iMajorVersion >= 1950 && iMajorVersion < 2200)
            {
                // In this band a code from the preceding year gives "Not supported !" whatever the
                // day.
                if (iYear == 2001)
                {
                    if (iDay >= 345)
                        sp = "Not supported !";
                    else if (iDay < 345)
                        sp = "Not supported !";
                }
                else if (iYear == 2002)
                {
                    // Adjacent ranges can share a label, for example 21..23 and 24..28 both give
                    // "0". Each is still tested as its own range.
                    if ((iDay >= 21) && (iDay < 24))
                        sp = "0";
                    else if ((iDay >= 24) && (iDay < 29))
                        sp = "0";
                    else if ((iDay >= 29) && (iDay < 73))
                        sp = "1";
                    else if ((iDay >= 73) && (iDay < 140))
                        sp = "1";
                    else if ((iDay >= 140) && (iDay < 203))
                        sp = "2";
                    else if ((iDay >= 203) && (iDay < 224))
                        sp = "3";
                    else if ((iDay >= 224) && (iDay < 262))
                        sp = "5";
                    else if ((iDay >= 262) && (iDay < 264))
                        sp = "4";
                    else if ((iDay >= 264) && (iDay < 315))
                        sp = "7";
                    else if (iDay >= 315)
                        sp = "5";
                    else
                        sp = "Not supported !";
                }
            }
            //2003       2200 - 2500;
            else if (iMajorVersion >= 2200 && iMajorVersion < 2500)
            {
                // As in the previous band, any preceding-year code gives "Not supported !".
                if (iYear == 2002)
                {
                    if (iDay >= 301)
                        sp = "Not supported !";
                    else if (iDay < 301)
                        sp = "Not supported !";
                }
                else if (iYear == 2003)
                {
                    if ((iDay >= 9) && (iDay < 35))
                        sp = "0";
                    else if ((iDay >= 35) && (iDay < 63))
                        sp = "0";
                    else if ((iDay >= 63) && (iDay < 71))
                        sp = "1";
                    else if ((iDay >= 71) && (iDay < 114))
                        sp = "2";
                    else if ((iDay >= 114) && (iDay < 135))
                        sp = "2";
                    else if ((iDay >= 135) && (iDay < 195))
                        sp = "4";
                    else if ((iDay >= 195) && (iDay < 258))
                        sp = "3";
                    else if ((iDay >= 258) && (iDay < 279))
                        sp = "5";
                    else if ((iDay >= 279) && (iDay < 329))
                        sp = "4";
                    else if (iDay >= 329)
                        sp = "7";
                    else
                        sp = "Not supported !";
                }
            }
            //2004       2500 - 2800;
            else if (iMajorVersion >= 2500 && iMajorVersion < 2800)
            {
                if (iYear == 2003)
                {
                    // A preceding-year code from day 310 on counts as "0". Earlier days give "Not
                    // supported !".
                    if (iDay >= 251 && iDay < 310)
                        sp = "Not supported !";
                    else if (iDay >= 310)
                        sp = "0";
                    else if (iDay < 251)
                        sp = "Not supported !";
                }
                else if (iYear == 2004)
                {
                    // Days 0..5 of year 2004 match no range and fall to the final else, which
                    // gives "0".
                    if ((iDay >= 6) && (iDay < 26))
                        sp = "1";
                    else if ((iDay >= 26) && (iDay < 77))
                        sp = "2";
                    else if ((iDay >= 77) && (iDay < 173))
                        sp = "2";
                    else if ((iDay >= 173) && (iDay < 202))
                        sp = "3";
                    else if ((iDay >= 202) && (iDay < 265))
                        sp = "5";
                    else if ((iDay >= 265) && (iDay < 348))
                        sp = "4";
                    else if ((iDay >= 348))
                        sp = "4";
                    else
                        sp = "0";
                }
            }
            //2005       2800 - 3100;
            else if (iMajorVersion >= 2800 && iMajorVersion < 3100)
            {
                // Every branch here gives "Not supported !", so a 2004 code is never graded in
                // this band.
                if (iYear == 2004)
                {
                    if (iDay >= 239 && iDay < 302)
                        sp = "Not supported !";
                    else if (iDay >= 302)
                        sp = "Not supported !";
                    else if (iDay < 239)
                        sp = "Not supported !";
                }
                else if (iYear == 2005)
                {
                    // Days 0..44 of year 2005 fall through to "Not supported !".
                    if ((iDay >= 45) && (iDay < 80))
                        sp = "0";
                    else if ((iDay >= 80) && (iDay < 102))
                        sp = "1";
                    else if ((iDay >= 102) && (iDay < 151))
                        sp = "2";
                    else if ((iDay >= 151) && (iDay < 192))
                        sp = "4";
                    else if ((iDay >= 192) && (iDay < 257))
                        sp = "3";
                    else if ((iDay >= 257))
                        sp = "4";
                    else
                        sp = "Not supported !";
                }
            }
            //2006       3100 - 3400;
            else if (iMajorVersion >= 3100 && iMajorVersion < 3400)
            {
                // A preceding-year code from day 288 on is graded 0, 1 or 2, for example day 330
                // gives "1". Days before 288 give "Not supported !".
                if (iYear == 2005)
                {
                    if (iDay >= 213 && iDay < 288)
                        sp = "Not supported !";
                    else if (iDay >= 288 && iDay < 320)
                        sp = "0";
                    else if (iDay >= 320 && iDay < 342)
                        sp = "1";
                    else if (iDay >= 342)
                        sp = "2";
                    else if (iDay < 213)
                        sp = "Not supported !";
                }

                else if (iYear == 2006)
                {
                    // Days 0..2 of year 2006 reach the else and give "2", the same label as the
                    // first range.
                    if ((iDay >= 3) && (iDay < 16))
                        sp = "2";
                    else if ((iDay >= 16) && (iDay < 46))
                        sp = "4";
                    else if ((iDay >= 46) && (iDay < 54))
                        sp = "4";
                    else if ((iDay >= 54) && (iDay < 93))
                        sp = "5";
                    else if ((iDay >= 93) && (iDay < 109))
                        sp = "3";
                    else if ((iDay >= 109) && (iDay < 243))
                        sp = "5";
                    else if ((iDay >= 243) && (iDay < 305))
                        sp = "4";
                    else if ((iDay >= 305))
                        sp = "7";
                    else
                        sp = "2";
                }
            }
            //2007       3400 - 3800;
            else if (iMajorVersion >= 3400 && iMajorVersion < 3800)
            {
                if (iYear == 2006)
                {
                    // A preceding-year code is graded from day 269 on. Day 360, for example, gives
                    // ">=3".
                    if (iDay >= 207 && iDay < 269)
                        sp = "Not supported !";
                    else if (iDay >= 269 && iDay < 290)
                        sp = "0";
                    else if (iDay >= 290 && iDay < 313)
                        sp = "0";
                    else if (iDay >= 313 && iDay < 338)
                        sp = "1";
                    else if (iDay >= 338 && iDay < 355)
                        sp = "2";
                    else if ((iDay >= 355))
                        sp = ">=3";
                    else
                        sp = "Not supported !";
                }

                else if (iYear == 2007)
                {
                    // Days 0..44 of year 2007 fall to the else, which gives ">=3".
                    if ((iDay >= 45) && (iDay < 151))
                        sp = "2";
                    else if ((iDay >= 151) && (iDay < 303))
                        sp = "3";
                    else if ((iDay >= 303))
                        sp = "4";
                    else
                        sp = ">=3";
                }
            }

            //2008       3800 - 4100;
            else if (iMajorVersion >= 3800 && iMajorVersion < 4100)
            {
                if (iYear == 2007)
                {
                    // From this band on, the preceding-year rule has the same shape: from one
                    // cutoff day the label is "0", and before it "Not supported !". Here the
                    // cutoff is day 331.
                    if (iDay >= 256 && iDay < 331)
                        sp = "Not supported !";
                    else if (iDay >= 331)
                        sp = "0";
                    else if (iDay < 256)
                        sp = "Not supported !";
                }

                else if (iYear == 2008)
                {
                    // Days before 14 of year 2008 fall to the else and give "0".
                    if ((iDay >= 14) && (iDay < 29))
                        sp = "1";
                    else if ((iDay >= 29) && (iDay < 51))
                        sp = "2";
                    else if ((iDay >= 51) && (iDay < 70))
                        sp = "2";
                    else if ((iDay >= 70) && (iDay < 170))
                        sp = "4";
                    else if ((iDay >= 170) && (iDay < 297))
                        sp = "3";
                    else if (iDay >= 297)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2009       4100 - 4400;
            else if (iMajorVersion >= 4100 && iMajorVersion < 4400)
            {
                if (iYear == 2008)
                {
                    if (iDay >= 261 && iDay < 318)
                        sp = "Not supported !";
                    else if (iDay >= 318)
                        sp = "0";
                    else if (iDay < 261)
                        sp = "Not supported !";
                }

                else if (iYear == 2009)
                {
                    // For example, a 2009 code with day 200 falls in 181..326 and gives "3".
                    if ((iDay >= 14) && (iDay < 41))
                        sp = "1";
                    else if ((iDay >= 41) && (iDay < 83))
                        sp = "2";
                    else if ((iDay >= 83) && (iDay < 181))
                        sp = "2";
                    else if ((iDay >= 181) && (iDay < 327))
                        sp = "3";
                    else if (iDay >= 327)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2010       4400 - 4700;
            else if (iMajorVersion >= 4400 && iMajorVersion < 4700)
            {
                if (iYear == 2009)
                {
                    if (iDay >= 292 && iDay < 341)
                        sp = "Not supported !";
                    else if (iDay >= 341)
                        sp = "0";
                    else if (iDay < 292)
                        sp = "Not supported !";
                }

                else if (iYear == 2010)
                {
                    // Days before 11 of year 2010 give "0". From day 343 on the label is "4".
                    if ((iDay >= 11) && (iDay < 26))
                        sp = "1";
                    else if ((iDay >= 26) && (iDay < 131))
                        sp = "2";
                    else if ((iDay >= 131) && (iDay < 173))
                        sp = "4";
                    else if ((iDay >= 173) && (iDay < 343))
                        sp = "3";
                    else if (iDay >= 343)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2011       4700 - 5000;
            else if (iMajorVersion >= 4700 && iMajorVersion < 5000)
            {
                if (iYear == 2010)
                {
                    if (iDay >= 291 && iDay < 336)
                        sp = "Not supported !";
                    else if (iDay >= 336)
                        sp = "0";
                    else if (iDay < 291)
                        sp = "Not supported !";
                }

                else if (iYear == 2011)
                {
                    // For example, major 4800 with a 2011 code and day 100 falls in 82..167 and
                    // gives "2".
                    if ((iDay >= 17) && (iDay < 82))
                        sp = "1";
                    else if ((iDay >= 82) && (iDay < 168))
                        sp = "2";
                    else if ((iDay >= 168) && (iDay < 283))
                        sp = "3";
                    else if (iDay >= 283)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2012       5000 - 6000;
            else if (iMajorVersion >= 5000 && iMajorVersion < 6000)
            {
                if (iYear == 2011)
                {
                    if (iDay >= 276 && iDay < 321)
                        sp = "Not supported !";
                    else if (iDay >= 321)
                        sp = "0";
                    else if (iDay < 276)
                        sp = "Not supported !";
                }

                else if (iYear == 2012)
                {
                    // This band spans 5000..5999, so 5500 is graded here, for example day 150 of
                    // 2012 gives "2".
                    if ((iDay >= 27) && (iDay < 100))
                        sp = "1";
                    else if ((iDay >= 100) && (iDay < 170))
                        sp = "2";
                    else if ((iDay >= 170) && (iDay < 299))
                        sp = "3";
                    else if (iDay >= 299)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2013       6000 - 7000;
            else if (iMajorVersion >= 6000 && iMajorVersion < 7000)
            {
                if (iYear == 2012)
                {
                    if (iDay >= 283 && iDay < 340)
                        sp = "Not supported !";
                    else if (iDay >= 340)
                        sp = "0";
                    else if (iDay < 283)
                        sp = "Not supported !";
                }

                else if (iYear == 2013)
                {
                    // Days before 30 of year 2013 reach the else and give "0".
                    if ((iDay >= 30) && (iDay < 100))
                        sp = "1";
                    else if ((iDay >= 100) && (iDay < 205))
                        sp = "2";
                    else if ((iDay >= 205) && (iDay < 297))
                        sp = "3";
                    else if (iDay >= 297)
                        sp = "4";
                    else
                        sp = "0";
                }

            }
            //2014       7000 - 8000;
            else if (iMajorVersion >= 7000 && iMajorVersion < 8000)
            {
                if (iYear == 2013)
                {
                    if (iDay >= 280 && iDay < 330)
                        sp = "Not supported !";
                    else if (iDay >= 330)
                        sp = "0";
                    else if (iDay < 280)
                        sp = "Not supported !";
                }

                else if (iYear == 2014)
                {
                    if ((iDay >= 28) && (iDay < 104))
                        sp = "1";
                    else if ((iDay >= 104) && (iDay < 174))
                        sp = "2";
                    else if ((iDay >= 174) && (iDay < 302))
                        sp = "3";
                    else if (iDay >= 302)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2015       8000 - 9000;
            else if (iMajorVersion >= 8000 && iMajorVersion < 9000)
            {
                if (iYear == 2014)
                {
                    // The two upper ranges both give "0", so every preceding-year day from 344 on
                    // is graded "0".
                    if (iDay >= 287 && iDay < 344)
                        sp = "Not supported !";
                    else if (iDay >= 344 && (iDay < 350))
                        sp = "0";
                    else if (iDay >= 350)
                        sp = "0";
                    else if (iDay < 287)
                        sp = "Not supported !";
                }

                else if (iYear == 2015)
                {
                    // For example, a 2015 code with day 200 falls in 182..321 and gives "3".
                    if ((iDay >= 50) && (iDay < 75))
                        sp = "1";
                    else if ((iDay >= 75) && (iDay < 127))
                        sp = "2";
                    else if ((iDay >= 127) && (iDay < 182))
                        sp = "2";
                    else if ((iDay >= 182) && (iDay < 322))
                        sp = "3";
                    else if (iDay >= 322)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2016       9000 - 10000;
            else if (iMajorVersion >= 9000 && iMajorVersion < 10000)
            {
                if (iYear == 2015)
                {
                    // A preceding-year code is graded only from day 344 on. Every earlier day
                    // gives "Not supported !".
                    if (iDay >= 278 && iDay < 301)
                        sp = "Not supported !";
                    else if (iDay >= 301 && (iDay < 344))
                        sp = "Not supported !";
                    else if (iDay >= 344)
                        sp = "0";
                    else if (iDay < 278)
                        sp = "Not supported !";
                }

                else if (iYear == 2016)
                {
                    if ((iDay >= 48) && (iDay < 105))
                        sp = "1";
                    else if ((iDay >= 105) && (iDay < 195))
                        sp = "2";
                    else if ((iDay >= 195) && (iDay < 305))
                        sp = "3";
                    else if ((iDay >= 286))
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2017       10000 - 11000;
            else if (iMajorVersion >= 10000 && iMajorVersion < 11000)
            {
                if (iYear == 2016)
                {
                    if (iDay >= 292 && iDay < 340)
                        sp = "Not supported !";
                    else if (iDay >= 340)
                        sp = "0";
                    else if (iDay < 292)
                        sp = "Not supported !";
                }

                else if (iYear == 2017)
                {
                    // For example, major 10500 with a 2017 code and day 330 gives "4".
                    if ((iDay >= 43) && (iDay < 115))
                        sp = "1";
                    else if ((iDay >= 115) && (iDay < 233))
                        sp = "2";
                    else if ((iDay >= 233) && (iDay < 325))
                        sp = "3";
                    else if (iDay >= 325)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2018       11000 - 12000;
            else if (iMajorVersion >= 11000 && iMajorVersion < 12000)
            {
                if (iYear == 2017)
                {
                    // Both branches give "Not supported !", so no 2017 code is graded in this
                    // band.
                    if (iDay >= 291)
                        sp = "Not supported !";
                    else if (iDay < 291)
                        sp = "Not supported !";
                }

                else if (iYear == 2018)
                {
                    // Days 0..8 of year 2018 fall to the else and give "Not supported !".
                    if ((iDay >= 9) && (iDay < 65))
                        sp = "0";
                    else if ((iDay >= 65) && (iDay < 141))
                        sp = "1";
                    else if ((iDay >= 141) && (iDay < 211))
                        sp = "2";
                    else if ((iDay >= 211) && (iDay < 316))
                        sp = "3";
                    else if (iDay >= 316)
                        sp = "4";
                    else
                        sp = "Not supported !";
                }
            }

            //2019       12000 - 13000;
            else if (iMajorVersion >= 12000 && iMajorVersion < 13000)
            {
                if (iYear == 2018)
                {
                    if (iDay >= 263 && iDay < 359)
                        sp = "Not supported !";
                    else if (iDay >= 359)
                        sp = "0";
                    else if (iDay < 263)
                        sp = "Not supported !";
                }

                else if (iYear == 2019)
                {
                    // Year 2019 has no final else, yet every day gets a label, because the first
                    // test covers days below 57.
                    if (iDay < 57)
                        sp = "Not supported !";
                    else if ((iDay >= 57) && (iDay < 115))
                        sp = "1";
                    else if ((iDay >= 115) && (iDay < 227))
                        sp = "2";
                    else if ((iDay >= 227) && (iDay < 304))
                        sp = "3";
                    else if (iDay >= 304)
                        sp = "4";
                }
            }

            //2020       13000 - 14000;
            else if (iMajorVersion >= 13000 && iMajorVersion < 14000)
            {
                if (iYear == 2019)
                {
                    if (iDay >= 269 && iDay < 310)
                        sp = "Not supported !";
                    else if (iDay >= 310 && (iDay < 357))
                        sp = "Not supported !";
                    else if (iDay >= 357)
                        sp = "0";
                    else if (iDay < 269)
                        sp = "Not supported !";
                }

                else if (iYear == 2020)
                {
                    // Same shape as 2019: days below 62 of 2020 are "Not supported !", and from
                    // 296 on the label is "4".
                    if (iDay < 62)
                        sp = "Not supported !";
                    else if ((iDay >= 62) && (iDay < 128))
                        sp = "1";
                    else if ((iDay >= 128) && (iDay < 196))
                        sp = "2";
                    else if ((iDay >= 196) && (iDay < 296))
                        sp = "3";
                    else if (iDay >= 296)
                        sp = "4";
                }
            }

            //2021       14000 - 15000;
            else if (iMajorVersion >= 14000 && iMajorVersion < 15000)
            {
                if (iYear == 2020)
                {
                    if (iDay >= 273 && iDay < 322)
                        sp = "Not supported !";
                    else if (iDay >= 322)
                        sp = "0";
                    else if (iDay < 273)
                        sp = "Not supported !";
                }

                else if (iYear == 2021)
                {
                    // Every 2021 day from 85 on gives "2" here. GetServicePack2 grades those later
                    // days further.
                    if (iDay < 24)
                        sp = "Not supported !";
                    else if ((iDay >= 24) && (iDay < 85))
                        sp = "1";
                    else if (iDay >= 85)
                        sp = "2";
                }
            }

            else
            {
                // Every major outside the graded bands lands here, and all three branches give the
                // same label.
                if (iMajorVersion < 1500)
                    sp = "restricted";
                else if (iMajorVersion >= 14000)
                    sp = "restricted";
                else
                    sp = "restricted";
            }

            return sp;
        }

        /// <summary>
        /// For majors 1500..4999 the labels match GetServicePack branch for branch. Every other
        /// major is graded from the VersionData table. There, the table entries for the selected
        /// major and the code's year form half-open day ranges, and a day before the group's first
        /// entry gives "Not supported !".
        /// </summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string GetServicePack2(int iMajorVersion, string sDateCode)
        {
            string sp = "restricted";
            // Parsing is as strict as in GetServicePack: at least two '/'-separated integers, or
            // an uncaught exception.
            string[] items = sDateCode.Split('/');
            int iYear = Convert.ToInt32(items[0]);
            int iDay = Convert.ToInt32(items[1]);

            //2000       1500 - 1750;
            if (iMajorVersion >= 1500 && iMajorVersion < 1750)
            {
                if (iYear == 2000)
                {
                    // For example, major 1600 with a 2000 code and day 200 falls in 198..218 and
                    // gives "2".
                    if ((iDay >= 122) && (iDay < 142))
                        sp = "0";
                    else if ((iDay >= 142) && (iDay < 177))
                        sp = "0";
                    else if ((iDay >= 177) && (iDay < 198))
                        sp = "1";
                    else if ((iDay >= 198) && (iDay < 219))
                        sp = "2";
                    else if ((iDay >= 219) && (iDay < 239))
                        sp = "3";
                    else if ((iDay >= 239) && (iDay < 246))
                        sp = "4";
                    else if ((iDay >= 246) && (iDay < 269))
                        sp = "5";
                    else if ((iDay >= 269) && (iDay < 317))
                        sp = "6";
                    else if ((iDay >= 317) && (iDay < 338))
                        sp = "7";
                    else if ((iDay >= 338) && (iDay < 354))
                        sp = "8";
                    else if (iDay >= 354)
                        sp = ">= 9";
                    else if (iDay < 122)
                        sp = "less than SP0";
                    else
                        sp = "Not supported !";
                }
                else if (iYear == 2001)
                {
                    sp = "less than SP0";
                }
            }
            //2001       1750 - 1950;
            else if (iMajorVersion >= 1750 && iMajorVersion < 1950)
            {
                if (iYear == 2001)
                {
                    if ((iDay >= 37) && (iDay < 69))
                        sp = "0";
                    else if ((iDay >= 69) && (iDay < 87))
                        sp = "0";
                    else if ((iDay >= 87) && (iDay < 110))
                        sp = "1";
                    else if ((iDay >= 110) && (iDay < 142))
                        sp = "2";
                    else if ((iDay >= 142) && (iDay < 172))
                        sp = "3";
                    else if ((iDay >= 172) && (iDay < 201))
                        sp = "4";
                    else if ((iDay >= 201) && (iDay < 209))
                        sp = "5";
                    else if ((iDay >= 209) && (iDay < 236))
                        sp = "6";
                    else if ((iDay >= 236) && (iDay < 241))
                        sp = "7";
                    else if ((iDay >= 241) && (iDay < 282))
                        sp = "8";
                    else if ((iDay >= 282) && (iDay < 289))
                        sp = ">= 9";
                    else if (iDay >= 289)
                        sp = "> 9";
                    else if (iDay < 37)
                        sp = "less than SP0";
                    else
                        sp = "Not supported !";
                }
            }
            //2002       1950 - 2200;
            else if (iMajorVersion >= 1950 && iMajorVersion < 2200)
            {
                if (iYear == 2001)
                {
                    // Any 2001 code here gives "Not supported !" whatever the day.
                    if (iDay >= 345)
                        sp = "Not supported !";
                    else if (iDay < 345)
                        sp = "Not supported !";
                }
                else if (iYear == 2002)
                {
                    // For example, day 100 of 2002 falls in 73..139 and gives "1".
                    if ((iDay >= 21) && (iDay < 24))
                        sp = "0";
                    else if ((iDay >= 24) && (iDay < 29))
                        sp = "0";
                    else if ((iDay >= 29) && (iDay < 73))
                        sp = "1";
                    else if ((iDay >= 73) && (iDay < 140))
                        sp = "1";
                    else if ((iDay >= 140) && (iDay < 203))
                        sp = "2";
                    else if ((iDay >= 203) && (iDay < 224))
                        sp = "3";
                    else if ((iDay >= 224) && (iDay < 262))
                        sp = "5";
                    else if ((iDay >= 262) && (iDay < 264))
                        sp = "4";
                    else if ((iDay >= 264) && (iDay < 315))
                        sp = "7";
                    else if (iDay >= 315)
                        sp = "5";
                    else
                        sp = "Not supported !";
                }
            }
            //2003       2200 - 2500;
            else if (iMajorVersion >= 2200 && iMajorVersion < 2500)
            {
                if (iYear == 2002)
                {
                    if (iDay >= 301)
                        sp = "Not supported !";
                    else if (iDay < 301)
                        sp = "Not supported !";
                }
                else if (iYear == 2003)
                {
                    if ((iDay >= 9) && (iDay < 35))
                        sp = "0";
                    else if ((iDay >= 35) && (iDay < 63))
                        sp = "0";
                    else if ((iDay >= 63) && (iDay < 71))
                        sp = "1";
                    else if ((iDay >= 71) && (iDay < 114))
                        sp = "2";
                    else if ((iDay >= 114) && (iDay < 135))
                        sp = "2";
                    else if ((iDay >= 135) && (iDay < 195))
                        sp = "4";
                    else if ((iDay >= 195) && (iDay < 258))
                        sp = "3";
                    else if ((iDay >= 258) && (iDay < 279))
                        sp = "5";
                    else if ((iDay >= 279) && (iDay < 329))
                        sp = "4";
                    else if (iDay >= 329)
                        sp = "7";
                    else
                        sp = "Not supported !";
                }
            }
            //2004       2500 - 2800;
            else if (iMajorVersion >= 2500 && iMajorVersion < 2800)
            {
                if (iYear == 2003)
                {
                    // For example, day 320 of 2003 gives "0", and day 300 gives "Not supported !".
                    if (iDay >= 251 && iDay < 310)
                        sp = "Not supported !";
                    else if (iDay >= 310)
                        sp = "0";
                    else if (iDay < 251)
                        sp = "Not supported !";
                }
                else if (iYear == 2004)
                {
                    if ((iDay >= 6) && (iDay < 26))
                        sp = "1";
                    else if ((iDay >= 26) && (iDay < 77))
                        sp = "2";
                    else if ((iDay >= 77) && (iDay < 173))
                        sp = "2";
                    else if ((iDay >= 173) && (iDay < 202))
                        sp = "3";
                    else if ((iDay >= 202) && (iDay < 265))
                        sp = "5";
                    else if ((iDay >= 265) && (iDay < 348))
                        sp = "4";
                    else if ((iDay >= 348))
                        sp = "4";
                    else
                        sp = "0";
                }
            }
            //2005       2800 - 3100;
            else if (iMajorVersion >= 2800 && iMajorVersion < 3100)
            {
                if (iYear == 2004)
                {
                    if (iDay >= 239 && iDay < 302)
                        sp = "Not supported !";
                    else if (iDay >= 302)
                        sp = "Not supported !";
                    else if (iDay < 239)
                        sp = "Not supported !";
                }
                else if (iYear == 2005)
                {
                    // For example, day 170 of 2005 falls in 151..191 and gives "4".
                    if ((iDay >= 45) && (iDay < 80))
                        sp = "0";
                    else if ((iDay >= 80) && (iDay < 102))
                        sp = "1";
                    else if ((iDay >= 102) && (iDay < 151))
                        sp = "2";
                    else if ((iDay >= 151) && (iDay < 192))
                        sp = "4";
                    else if ((iDay >= 192) && (iDay < 257))
                        sp = "3";
                    else if ((iDay >= 257))
                        sp = "4";
                    else
                        sp = "Not supported !";
                }
            }
            //2006       3100 - 3400;
            else if (iMajorVersion >= 3100 && iMajorVersion < 3400)
            {
                if (iYear == 2005)
                {
                    if (iDay >= 213 && iDay < 288)
                        sp = "Not supported !";
                    else if (iDay >= 288 && iDay < 320)
                        sp = "0";
                    else if (iDay >= 320 && iDay < 342)
                        sp = "1";
                    else if (iDay >= 342)
                        sp = "2";
                    else if (iDay < 213)
                        sp = "Not supported !";
                }

                else if (iYear == 2006)
                {
                    if ((iDay >= 3) && (iDay < 16))
                        sp = "2";
                    else if ((iDay >= 16) && (iDay < 46))
                        sp = "4";
                    else if ((iDay >= 46) && (iDay < 54))
                        sp = "4";
                    else if ((iDay >= 54) && (iDay < 93))
                        sp = "5";
                    else if ((iDay >= 93) && (iDay < 109))
                        sp = "3";
                    else if ((iDay >= 109) && (iDay < 243))
                        sp = "5";
                    else if ((iDay >= 243) && (iDay < 305))
                        sp = "4";
                    else if ((iDay >= 305))
                        sp = "7";
                    else
                        sp = "2";
                }
            }
            //2007       3400 - 3800;
            else if (iMajorVersion >= 3400 && iMajorVersion < 3800)
            {
                if (iYear == 2006)
                {
                    if (iDay >= 207 && iDay < 269)
                        sp = "Not supported !";
                    else if (iDay >= 269 && iDay < 290)
                        sp = "0";
                    else if (iDay >= 290 && iDay < 313)
                        sp = "0";
                    else if (iDay >= 313 && iDay < 338)
                        sp = "1";
                    else if (iDay >= 338 && iDay < 355)
                        sp = "2";
                    else if ((iDay >= 355))
                        sp = ">=3";
                    else
                        sp = "Not supported !";
                }

                else if (iYear == 2007)
                {
                    // For example, day 200 of 2007 falls in 151..302 and gives "3".
                    if ((iDay >= 45) && (iDay < 151))
                        sp = "2";
                    else if ((iDay >= 151) && (iDay < 303))
                        sp = "3";
                    else if ((iDay >= 303))
                        sp = "4";
                    else
                        sp = ">=3";
                }
            }

            //2008       3800 - 4100;
            else if (iMajorVersion >= 3800 && iMajorVersion < 4100)
            {
                if (iYear == 2007)
                {
                    if (iDay >= 256 && iDay < 331)
                        sp = "Not supported !";
                    else if (iDay >= 331)
                        sp = "0";
                    else if (iDay < 256)
                        sp = "Not supported !";
                }

                else if (iYear == 2008)
                {
                    if ((iDay >= 14) && (iDay < 29))
                        sp = "1";
                    else if ((iDay >= 29) && (iDay < 51))
                        sp = "2";
                    else if ((iDay >= 51) && (iDay < 70))
                        sp = "2";
                    else if ((iDay >= 70) && (iDay < 170))
                        sp = "4";
                    else if ((iDay >= 170) && (iDay < 297))
                        sp = "3";
                    else if (iDay >= 297)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2009       4100 - 4400;
            else if (iMajorVersion >= 4100 && iMajorVersion < 4400)
            {
                if (iYear == 2008)
                {
                    if (iDay >= 261 && iDay < 318)
                        sp = "Not supported !";
                    else if (iDay >= 318)
                        sp = "0";
                    else if (iDay < 261)
                        sp = "Not supported !";
                }

                else if (iYear == 2009)
                {
                    if ((iDay >= 14) && (iDay < 41))
                        sp = "1";
                    else if ((iDay >= 41) && (iDay < 83))
                        sp = "2";
                    else if ((iDay >= 83) && (iDay < 181))
                        sp = "2";
                    else if ((iDay >= 181) && (iDay < 327))
                        sp = "3";
                    else if (iDay >= 327)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2010       4400 - 4700;
            else if (iMajorVersion >= 4400 && iMajorVersion < 4700)
            {
                if (iYear == 2009)
                {
                    if (iDay >= 292 && iDay < 341)
                        sp = "Not supported !";
                    else if (iDay >= 341)
                        sp = "0";
                    else if (iDay < 292)
                        sp = "Not supported !";
                }

                else if (iYear == 2010)
                {
                    // For example, day 150 of 2010 falls in 131..172 and gives "4", the same
                    // result as GetServicePack.
                    if ((iDay >= 11) && (iDay < 26))
                        sp = "1";
                    else if ((iDay >= 26) && (iDay < 131))
                        sp = "2";
                    else if ((iDay >= 131) && (iDay < 173))
                        sp = "4";
                    else if ((iDay >= 173) && (iDay < 343))
                        sp = "3";
                    else if (iDay >= 343)
                        sp = "4";
                    else
                        sp = "0";
                }
            }

            //2011       4700 - 5000;
            else if (iMajorVersion >= 4700 && iMajorVersion < 5000)
            {
                if (iYear == 2010)
                {
                    if (iDay >= 291 && iDay < 336)
                        sp = "Not supported !";
                    else if (iDay >= 336)
                        sp = "0";
                    else if (iDay < 291)
                        sp = "Not supported !";
                }

                else if (iYear == 2011)
                {
                    if ((iDay >= 17) && (iDay < 82))
                        sp = "1";
                    else if ((iDay >= 82) && (iDay < 168))
                        sp = "2";
                    else if ((iDay >= 168) && (iDay < 283))
                        sp = "3";
                    else if (iDay >= 283)
                        sp = "4";
                    else
                        sp = "0";
                }
            }
            else
            {

                // Rebuilt on each call that reaches this branch. Entries must stay sorted by Major
                // across the list and by Day within each Major and Year group, because the
                // selection and the range loop below both rely on list order.
                List<VersionData> versions = new List<VersionData>();
                versions.AddRange(new VersionData[]{
                        // Major, Year, Day, ServicePack
                        //2011       4700 - 5000;
                        new VersionData(5000, 2011, 321, "0"),
                        //2012       5000 - 6000;
                        new VersionData(5000, 2012, 27, "1"),
                        new VersionData(5000, 2012, 100, "2"),
                        new VersionData(5000, 2012, 170, "3"),
                        new VersionData(5000, 2012, 299, "4"),
                        //2013       6000 - 7000;
                        new VersionData(6000, 2012, 340, "0"),
                        new VersionData(6000, 2013, 30, "1"),
                        new VersionData(6000, 2013, 100, "2"),
                        new VersionData(6000, 2013, 205, "3"),
                        new VersionData(6000, 2013, 297, "4"),
                        //2014       7000 - 8000;
                        new VersionData(7000, 2013, 330, "0"),
                        new VersionData(7000, 2014, 28, "1"),
                        new VersionData(7000, 2014, 104, "2"),
                        new VersionData(7000, 2014, 174, "3"),
                        new VersionData(7000, 2014, 302, "4"),
                        //2015       8000 - 9000;
                        new VersionData(8000, 2014, 344, "0"),
                        new VersionData(8000, 2014, 350, "0"),
                        new VersionData(8000, 2015, 50, "1"),
                        new VersionData(8000, 2015, 75, "2"),
                        new VersionData(8000, 2015, 127, "2"),
                        new VersionData(8000, 2015, 182, "3"),
                        new VersionData(8000, 2015, 322, "4"),
                        //2016       9000 - 10000;
                        new VersionData(9000, 2015, 301, "Not supported !"),
                        new VersionData(9000, 2015, 344, "0"),
                        new VersionData(9000, 2016, 48, "1"),
                        new VersionData(9000, 2016, 105, "2"),
                        new VersionData(9000, 2016, 195, "3"),
                        new VersionData(9000, 2016, 286, "4"),
                        //2017       10000 - 11000;
                        new VersionData(10000, 2016, 340, "0"),
                        new VersionData(10000, 2017, 43, "1"),
                        new VersionData(10000, 2017, 115, "2"),
                        new VersionData(10000, 2017, 233, "3"),
                        new VersionData(10000, 2017, 325, "4"),
                        //2018           11000 - 12000;
                        new VersionData(11000, 2017, 291, "Not supported !"),
                        new VersionData(11000, 2018, 9, "0"),
                        new VersionData(11000, 2018, 65, "1"),
                        new VersionData(11000, 2018, 141, "2"),
                        new VersionData(11000, 2018, 211, "3"),
                        new VersionData(11000, 2018, 316, "4"),
                        //2019           12000 - 13000;
                        new VersionData(12000, 2018, 359, "0"),
                        new VersionData(12000, 2019, 57, "1"),
                        new VersionData(12000, 2019, 115, "2"),
                        new VersionData(12000, 2019, 227, "3"),
                        new VersionData(12000, 2019, 304, "4"),
                        //2020       13000 - 14000;
                        new VersionData(13000, 2019, 310, "Not supported !"),
                        new VersionData(13000, 2019, 357, "0"),
                        new VersionData(13000, 2020, 62, "1"),
                        new VersionData(13000, 2020, 128, "2"),
                        new VersionData(13000, 2020, 196, "3"),
                        new VersionData(13000, 2020, 296, "4"),
                        //2021       14000 - 15000;
                        new VersionData(14000, 2020, 322, "0"),
                        new VersionData(14000, 2021, 24, "1"),
                        new VersionData(14000, 2021, 85, "2"),
                        new VersionData(14000, 2021, 166, "5"),
                        new VersionData(14000, 2021, 301, "7"),
                        //2022       14800 -
                        new VersionData(14800, 2021, 216, ">=1"),
                        //2023       15000 -
                        new VersionData(15000, 2021, 255, "Not supported !")
                    });

                int iSelectedMajor;
                // Aggregate walks neighbouring entries and settles on the last Major not above
                // iMajorVersion, provided a larger Major follows. For 7500 it passes the 5000 and
                // 6000 entries, holds 7000 once the pair 7000 and 8000 brackets it, and keeps 7000
                // to the end. For 14900 it ends on 14800.
                iSelectedMajor = versions.Aggregate((prev, next) => iMajorVersion >= prev.Major && iMajorVersion < next.Major ? prev : next).Major;
                // Only entries of the selected major and the code's own year remain, in list
                // order. If none match, the loop does nothing and "restricted" is returned, for
                // example for major 7500 with a 2016 code.
                VersionData[] data = versions.Where(item => item.Major == iSelectedMajor && item.Year == iYear).ToArray();

                // Each step either compares against the next entry or, for the last one, treats it
                // as open-ended. Each step tests only its own range, so no break is needed.
                for (int i = 0; i < data.Count<VersionData>(); i++)
                {
                    VersionData curItem = data[i];
                    if (i + 1 < data.Count<VersionData>())
                    {
                        VersionData nextItem = data[i + 1];

                        // Each entry covers days from its own Day up to the next entry's Day. For
                        // major 7000 and year 2014, day 150 falls in 104..173 and gives "2".
                        if (iDay >= curItem.Day && iDay < nextItem.Day)
                        {
                            sp = curItem.ServicePack;
                        }
                    }
                    else if (iDay >= curItem.Day)
                    {
                        // The last entry is open-ended, so day 310 in that group gives "4". A
                        // single-entry group such as 14800 in 2021 gives ">=1" from day 216 on.
                        sp = curItem.ServicePack;
                    }
                    else if (iDay < data[0].Day)
                    {
                        // Set only while the loop looks at the last entry. So day 10 for major
                        // 7000 in 2014, which is before the first Day of 28, ends as "Not
                        // supported !".
                        sp = "Not supported !";
                    }
                }
            }
            return sp;
        }

        /// <summary>
        /// One row of the GetServicePack2 table: from day Day of year Year onward, hosts whose
        /// major selects Major report ServicePack.
        /// </summary>
        public class VersionData
        {
            int _Major = 0;
            int _Year = 0;
            int _Day = 0;
            string _ServicePack = "";

            public int Major
            {
                [MethodImpl(MethodImplOptions.NoInlining)]
                get { return _Major; }
                [MethodImpl(MethodImplOptions.NoInlining)]
                set { _Major = value; }
            }

            public int Year
            {
                [MethodImpl(MethodImplOptions.NoInlining)]
                get { return _Year; }
                [MethodImpl(MethodImplOptions.NoInlining)]
                set { _Year = value; }
            }

            public int Day
            {
                [MethodImpl(MethodImplOptions.NoInlining)]
                get { return _Day; }
                [MethodImpl(MethodImplOptions.NoInlining)]
                set { _Day = value; }
            }

            public string ServicePack
            {
                [MethodImpl(MethodImplOptions.NoInlining)]
                get { return _ServicePack; }
                [MethodImpl(MethodImplOptions.NoInlining)]
                set { _ServicePack = value; }
            }

            /// <summary>
            /// Arguments come in the order major, year, day, label, and go through the property
            /// setters.
            /// </summary>
            [MethodImpl(MethodImplOptions.NoInlining)]
            public VersionData(int Major, int Year, int Day, string SP)
            {
                this.Major = Major;
                this.Year = Year;
                this.Day = Day;
                this.ServicePack = SP;
            }
        }
        #endregion
    }
}
