// Stand-in for the licence store of the VALRETIA SE Tools (the licence server side that reads the
// licences installed on a computer, evaluates licence strings and stores them). That store can't be
// had here, so this stand-in always refuses: it reads no licences (version 0, form "unknown",
// count 0), evaluates every licence string as invalid and saves nothing. It makes no licence key.
using System;

public class VALRETIATools_Licenses
{
    /// <summary>One licence entry (tool index, name, short name).</summary>
    public struct tLicense
    {
        public int LicIndex;
        public string LicName;
        public string LicShortName;
    }

    private tLicense[] m_Licenses = new tLicense[0];

    /// <summary>SE version the licences are bound to; 0 = none.</summary>
    public int LicenseVersion { get; private set; }
    /// <summary>SE version named by the last evaluated licence string; 0 = none read.</summary>
    public int LicenseFileVersion { get; private set; }
    /// <summary>"Demo", "Normal" or "unknown".</summary>
    public string LicenseForm { get; private set; } = "unknown";
    public DateTime LicenseValidFrom { get; private set; }
    public DateTime LicenseValidTo { get; private set; }
    public int LicenseCount { get { return m_Licenses.Length; } }
    public int MaxIndex { get { return m_Licenses.Length; } }

    public tLicense this[int Index] { get { return m_Licenses[Index]; } }

    /// <summary>Reads the licences of this computer for an SE version: none here.</summary>
    public void ReadAllLicenses(int SEVersion)
    {
        Clear();
    }

    /// <summary>Evaluates a licence string; returns the number of valid licences (always 0 here).</summary>
    public int EvaluateLicenseString(string LicenseString, int SEVersion)
    {
        Clear();
        return LicenseCount;
    }

    /// <summary>Binds the evaluated licences to an SE version (only when there are any).</summary>
    public void ForceSEVersion(int SEVersion)
    {
        if (LicenseCount > 0) LicenseVersion = SEVersion;
    }

    /// <summary>Stores the licences on the computer: refused here, nothing is saved.</summary>
    public bool SaveAllLicenses()
    {
        return false;
    }

    private void Clear()
    {
        m_Licenses = new tLicense[0];
        LicenseVersion = 0;
        LicenseFileVersion = 0;
        LicenseForm = "unknown";
        LicenseValidFrom = DateTime.MinValue;
        LicenseValidTo = DateTime.MinValue;
    }
}
