// Stand-in for the SolidLine file licence (another vendor's): it reads no licence and grants none, every check-out is refused with an error text.
using System;
using System.IO;

namespace SolidLine
{
    public class License
    {
        private readonly string m_sLicenseFile;
        private string m_sLastError = "";

        public License(string sLicenseFile)
        {
            if (string.IsNullOrEmpty(sLicenseFile)) throw new ArgumentException("No licence file given.");
            m_sLicenseFile = sLicenseFile;
        }

        /// <summary>0 when the licence file exists, else 1.</summary>
        public int Initialize()
        {
            if (File.Exists(m_sLicenseFile)) return 0;
            m_sLastError = "Licence file not found: " + m_sLicenseFile;
            return 1;
        }

        /// <summary>Always refused: nonzero, with the reason in GetLastError.</summary>
        public int CheckOut(string sProduct, string sVersion)
        {
            m_sLastError = string.Format("No licence for {0} {1} in {2}: licence refused.", sProduct, sVersion, m_sLicenseFile);
            return 1;
        }

        public void CheckIn(string sProduct)
        {
            m_sLastError = string.Format("No licence for {0} was checked out.", sProduct);
        }

        public string GetLastError()
        {
            return m_sLastError;
        }
    }
}
