// Stand-in for the Solid Edge install data COM class (SolidEdgeInstallData.SEInstallData): the
// installed major version comes from the setting VALRETIA_SE_VERSION (e.g. "107"). Without that
// setting, creating the class fails as a COM class that is not registered does.
using System;
using System.Runtime.InteropServices;
using SolidEdgeStandIn;

namespace SolidEdgeInstallData_VALRETIA
{
    public interface SEInstallData
    {
        int GetMajorVersion();
    }

    public class SEInstallDataClass : ComStandIn, SEInstallData
    {
        /// <summary>Setting: the installed Solid Edge major version.</summary>
        public const string VersionSetting = "VALRETIA_SE_VERSION";

        private readonly int m_Major;

        public SEInstallDataClass()
        {
            string v = Environment.GetEnvironmentVariable(VersionSetting);
            if (string.IsNullOrEmpty(v))
                throw new COMException("Retrieving the COM class factory for component SEInstallData failed: Class not registered (Exception from HRESULT: 0x80040154 (REGDB_E_CLASSNOTREG)).", unchecked((int)0x80040154));
            m_Major = int.Parse(v.Split('.')[0], System.Globalization.CultureInfo.InvariantCulture);
        }

        public int GetMajorVersion() { return m_Major; }
    }
}
