/*
 * Implements IDalviMex as a thin adapter: the constructor stores the SolidWorks application object
 * and builds one DraveTra instance, and most interface methods forward to that instance after a
 * null guard. Methods that need the running application check both fields, while the license and
 * data-path methods check only the library. The service-pack and version-year methods call static
 * DraveTra members without any guard. INI access is separate: LoadINIFile fills a third field that
 * GetINIFileEntryValue and GetINISections read, so they return empty results until a load
 * succeeds.
 */
using System.Collections;
using System.Runtime.CompilerServices;

namespace DalviMex.Interface
{
    public class cDalviMex : IDalviMex
    {


        #region  Methods of cDalviMex

        [MethodImpl(MethodImplOptions.NoInlining)]
        public cDalviMex(object oSWApp, bool bGermanLng, string sProductName, string sVersionText, string sInfoText, string sHelpFileName)
		{
            // A direct cast: an object that is not SldWorks throws InvalidCastException, while
            // null stays null and makes every application-dependent method below return its
            // fallback.
            swXApp = (SolidWorks.Interop.sldworks.SldWorks)oSWApp; 
            // The language flag and product texts are handed to the library once here, and later
            // calls reuse this single instance.
            cPWLibrary = new DalviMex.DraveTra(bGermanLng, sProductName, sVersionText, sInfoText, sHelpFileName);
           
       }


        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.IsValidSWXVersion(int iMinVersion, int iMaxVersion, out object[] oErr, string sNameProduct, bool silent)
	
        {
            // The fallback result is false with a null error array, so callers must null-check
            // oErr before reading it.
            if ((cPWLibrary == null) || (swXApp == null))
            {
                oErr = null;
                return false;
            }

            return cPWLibrary.IsValidSWXVersion(swXApp, iMinVersion, iMaxVersion, out oErr, sNameProduct, silent);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.IsSWXVersion(int version)
        {
            if ((cPWLibrary == null) || (swXApp == null))
                return false;

            return cPWLibrary.IsSWXVersion(swXApp, version);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        int IDalviMex.GetSWXVersion()
        {
            // 0 serves as the unknown version when either field is missing.
            if ((cPWLibrary == null) || (swXApp == null))
                return 0;

            return cPWLibrary.GetSWXVersion(swXApp);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.PWAddinManagerMarkReload()
        {
            if ((cPWLibrary == null) || (swXApp == null))
                return false;

            return cPWLibrary.PWAddinManagerMarkReload(swXApp);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        object IDalviMex.GetSWXBackgroundColor()
        {
            // Returns null rather than a color when no application is available, and callers must
            // handle that.
            if ((cPWLibrary == null) || (swXApp == null))
                return null;

            return cPWLibrary.GetSWXBackgroundColor(swXApp);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        void IDalviMex.ChangeCurrentLanguage()
        {
            if ((cPWLibrary == null) || (swXApp == null))
                return;
           
            cPWLibrary.ChangeCurrentLanguage(swXApp);

        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        string IDalviMex.GetServicePack(int iMajorVersion, string sDateCode)
        {
            // A static call that needs neither field, so it works even when construction left the
            // library or application null.
            return DraveTra.GetServicePack(iMajorVersion, sDateCode);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        string IDalviMex.GetServicePack2(int iMajorVersion, string sDateCode)
        {
            return DraveTra.GetServicePack2(iMajorVersion, sDateCode);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        string IDalviMex.GetVersionYear(int iMajorVersion)
        {
            return DraveTra.GetVersionYear(iMajorVersion);
        }
 
        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.UseFlexNet(ref string sLicenseFile)
        {
            // Only the library is required here; the SolidWorks application is not consulted.
            // sLicenseFile is left unchanged on the false path.
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.UseFlexNet(ref sLicenseFile);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.IsBetaVersion(out bool bBeta_has_expired)
        {
            if (cPWLibrary == null)
            {
                // The out parameter must be assigned on every path; here false means neither a
                // beta nor expired.
                bBeta_has_expired = false;
                return false;
            }
            return cPWLibrary.IsBetaVersion(out bBeta_has_expired);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.GetDataPath(string sKeyNameProduct, out string sDataPath)
        {
            if (cPWLibrary == null)
            {
                // An empty string rather than null on this path, so callers can use sDataPath
                // without a null check when the library is missing.
                sDataPath = "";
                return false;
            }

            return cPWLibrary.GetDataPath(sKeyNameProduct, out sDataPath);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.GetDataPath2(string sKeyNameProduct, out string sDataPath)
        {
            if (cPWLibrary == null)
            {
                sDataPath = "";
                return false;
            }

            return cPWLibrary.GetDataPath2(sKeyNameProduct, out sDataPath);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.SetDataPath(string sKeyNameProduct, string defaultValue)
        {
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.SetDataPath(sKeyNameProduct, defaultValue);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.SetDataPath2(string sKeyNameProduct, string defaultValue)
        {
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.SetDataPath2(sKeyNameProduct, defaultValue);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.CreateINIFileFromRegistryPath(string sRegistryPath, string sINIFilename)
        {
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.CreateINIFileFromRegistryPath(sRegistryPath, sINIFilename);
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.LoadINIFile(string sINIFilename)
        {
            // Cleared first so that a failed load also discards any earlier file; entry and
            // section queries then return empty results.
            cpwINIFile = null;

            if (string.IsNullOrEmpty(sINIFilename))
                return false;

            if (!System.IO.File.Exists(sINIFilename))
                return false;

            // A fresh parser is created on each call, so loading a second file replaces the first
            // rather than merging into it.
            cpwINIFile = new IniParsing.IniFile();
            cpwINIFile.Load(sINIFilename);

            return true;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        string IDalviMex.GetINIFileEntryValue(string sSection, string sKey)
        {
            if (cpwINIFile == null)
                return string.Empty;

            // Null or empty section and key names are rejected before the parser is touched.
            if(string.IsNullOrEmpty(sSection) || string.IsNullOrEmpty(sKey))
                return string.Empty;

            string _value = cpwINIFile.GetKeyValue(sSection, sKey);
            // A null or empty value from the parser becomes an empty string, so callers see one
            // form for both.
            if (string.IsNullOrEmpty(_value))
                return "";
            return _value;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        ArrayList IDalviMex.GetINISections()
        {
            // Created before the guard so the caller always gets a list, which is empty when no
            // file is loaded.
            ArrayList aSections = new ArrayList();

            if (cpwINIFile == null)
                return aSections;

            foreach (IniParsing.IniFile.IniSection section in cpwINIFile.GetSections())
            {
                // Only the names are copied, in the order the parser yields its sections; for
                // example, a file with [General] and [Paths] gives "General", "Paths".
                aSections.Add(section.GetName());
            }
            return aSections;
        }
        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.ShowLicenseForm(ref string err_msg)
        {
            // err_msg is left unchanged when the library is missing, and the caller sees only
            // false.
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.ShowLicenseForm(ref err_msg);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.CheckForLicense(ref string err_msg)
        {
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.CheckForLicense(ref err_msg);
        }


        [MethodImpl(MethodImplOptions.NoInlining)]
        bool IDalviMex.CheckForLicenseSilent(ref string err_msg)
        {
            if (cPWLibrary == null)
                return false;

            return cPWLibrary.CheckForLicenseSilent(ref err_msg);
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        void IDalviMex.ReturnFloatingLicense()
        {
            if (cPWLibrary == null)
                return;

            // No result is reported, and with no library the call does nothing.
            cPWLibrary.ReturnFloatingLicense();

            return;
        }
        #endregion

        #region  Variables of cDalviMex
        DraveTra cPWLibrary = null;
        SolidWorks.Interop.sldworks.SldWorks swXApp = null;
        IniParsing.IniFile cpwINIFile = null;
        #endregion

    }
}
