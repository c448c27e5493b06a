using System;
using System.Windows.Forms;
using System.Drawing.Imaging;
using System.Xml;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;

namespace DalviMex.Interface
{
	public interface IDalviMex
	{
		/// <summary>
		/// Both version bounds are passed in together, and any error details come back through
		/// oErr. The silent flag defaults to true.
		/// </summary>
		bool IsValidSWXVersion(int iMinVersion, int iMaxVersion, out object[] oErr, string sNameProduct = "", bool silent = true);
		bool IsSWXVersion(int version);
		int GetSWXVersion();

		bool GetDataPath(string sKeyNameProduct, out string sDataPath);
		bool GetDataPath2(string sKeyNameProduct, out string sDataPath);

		bool SetDataPath(string sKeyNameProduct, string defaultValue);
		bool SetDataPath2(string sKeyNameProduct, string defaultValue);

		bool PWAddinManagerMarkReload();

		object GetSWXBackgroundColor();

		void ChangeCurrentLanguage();

		//return the servicepack

		string GetServicePack(int iMajorVersion, string sDateCode);
		string GetServicePack2(int iMajorVersion, string sDateCode);




		//return the name of the version year for the SWX version, (default is swx version) e.g. @@2007
		string GetVersionYear(int iMajorVersion);

        /// <summary>
        /// The method's return value and bBeta_has_expired are separate results, and both must be
        /// read.
        /// </summary>
        bool IsBetaVersion(out bool bBeta_has_expired);

        bool CreateINIFileFromRegistryPath(string sRegistryPath,string sINIFilename);
        bool LoadINIFile(string sINIFilename);
        string GetINIFileEntryValue(string sSection, string sKey);


		System.Collections.ArrayList GetINISections();

        //share license server

        bool UseFlexNet(ref string sLicenseFile);


        bool ShowLicenseForm(ref string err_msg);
        bool CheckForLicense(ref string err_msg);
        bool CheckForLicenseSilent(ref string err_msg);

        void ReturnFloatingLicense();
    }
}
namespace DalviMex.DrawingRaster
{
    /// <summary>
    /// Flags enum: each member is a distinct power of two, so filters combine with bitwise OR, e.g.
    /// Lines | Arcs | DimLines = 7. Any new member must take the next unused bit (32) or it will
    /// overlap an existing filter.
    /// </summary>
    [Flags]
    public enum GeometryElements_e
    {
        /// <summary>
        /// Zero means no geometry is filtered; it cannot be tested with HasFlag, since every value
        /// contains zero.
        /// </summary>
        None = 0, //Geometry elements filter none
        Lines = 1,
        Arcs = 2,
        DimLines = 4, //Geometry elements filter dimension lines
        Annotations = 8, //Geometry elements filter annotations
        SketchLines = 16, //Geometry elements filter sketch entities
    }
}



namespace IniParser.Model.Formatting {
    /// <summary>
    /// Formatter implementations produce the text written to an INI file, using the parser
    /// configuration in the Configuration property.
    /// </summary>
    public interface IIniDataFormatter {
        /// <summary>
        /// Prints the IniData to the INI file using a custom format
        /// </summary>
        /// <param name="iniData"></param>
        /// <returns></returns>
        string IniDataToString(IniData iniData);

        /// <summary>
        /// Reference to the parser configuration in use
        /// </summary>
        IniParser.Model.Configuration.IniParserConfiguration Configuration { get; set; }
    }
}
