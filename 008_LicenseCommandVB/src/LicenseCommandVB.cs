using System;
using System.Linq;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace LicenseCommandVB {
    internal static class LicenseTool {

        [System.STAThread]
        public static void Main() {
            string strCultureName = System.Globalization.CultureInfo.CurrentUICulture.Name;
            LicenseCommandVB.VALRETIA.Common.CommandParser cp = new LicenseCommandVB.VALRETIA.Common.CommandParser("VALRETIA License Utility");
            string VersionMessage = "";
            string ErrMsg = "";
            SEAddinTools myTools = null;
            cp.Argument("f", "filename", "License File Name", "Path to license file", 1, (_, v) => LicenseFile = v);
            cp.Argument("q", "query", "Query existing licenses", (_, v) => query = true);
            cp.Argument("v", "Verbose", "Verbose output", (_, v) => verbose = true);
            cp.Argument("o", "off", "switch off tools, format <x>[:<y>:...] (x, y are tool numbers)", "switch off tool", 1, (_, v) => SwitchOff = v);
            cp.Argument("g", "global", "path to global preference files", "global preferences path", 1, (_, v) => globalPath = v);
            cp.Argument("?", "help", "Shows the help screen.", (uint)LicenseCommandVB.VALRETIA.Common.CommandParser.CommandAttributes.Help, (_, v) => showHelp = true);
            cp.Parse();
            if (cp.UnknownCommands.Count > 0) {
                foreach (string cmd in cp.UnknownCommands) {
                    System.Console.WriteLine("Invalid command: " + cmd);
                }
                System.Console.WriteLine(cp.GetHelp());
            } else if (cp.MissingRequiredCommands.Count > 0 && !showHelp) {
                foreach (string cmd in cp.MissingRequiredCommands) {
                    System.Console.WriteLine("ERROR: Missing argument: " + cmd);
                }
                System.Console.WriteLine(cp.GetHelp());
            } else if (!showHelp) {
                m_CurrentSEVersion = GetCurrentSEVersion(ref VersionMessage);
                if (m_CurrentSEVersion > 0) {
                    if (!string.IsNullOrEmpty(globalPath)) {
                        SEAddinToolInfo.SetGlobalPath(m_CurrentSEVersion, globalPath);
                        System.Console.WriteLine("Global preference path set to:  " + globalPath);
                    }
                    myTools = new SEAddinTools();
                    myTools.SEVersion = m_CurrentSEVersion;
                    myTools.ToolPath = LicenseCommandVB.My.MyProject.Application.Info.DirectoryPath + "\\Tools";
                    if (string.IsNullOrEmpty(myTools.ToolPath)) {
                        System.Console.WriteLine("No VALRETIA SE Tools found in " + LicenseCommandVB.My.MyProject.Application.Info.DirectoryPath + "\\Tools");
                    } else {
                        myTools.GetPBUSETools(null, strCultureName, null, false, false, "");
                        if (!string.IsNullOrEmpty(myTools.ToolErrors)) {
                            System.Console.WriteLine("Errors while loading VALRETIA SE Tools\r\n" + myTools.ToolErrors);
                        }
                    }
                } else {
                    System.Console.WriteLine("Install Solid Edge first");
                }
                if (query) {
                    System.Console.WriteLine(VersionMessage);
                    if (m_CurrentSEVersion > 0) {
                        VALRETIATools_Licenses fileLics = new VALRETIATools_Licenses();
                        fileLics.ReadAllLicenses(m_CurrentSEVersion);
                        if (ErrMsg == "" && myTools != null) {
                            string langSource = "";
                            string keptPath = "";
                            bool folderExists = false;
                            System.Console.WriteLine("Language:    " + SEAddinToolInfo.GetLanguage(ref langSource));
                            System.Console.WriteLine("Global Path: " + SEAddinToolInfo.GetGlobalPath(m_CurrentSEVersion, "?", ref keptPath, ref folderExists));
                            System.Console.WriteLine("Found " + myTools.Count.ToString() + " SE Tools");
                            System.Console.WriteLine(LicenseHeaderString(fileLics));
                            if (fileLics == null) {
                                System.Console.WriteLine("No licenses installed");
                            } else {
                                if (fileLics.LicenseCount == 0) {
                                    System.Console.WriteLine("No licenses installed");
                                } else {
                                    System.Console.WriteLine("Licenses for VALRETIA SE Tools:");
                                    int i = 0;
                                    int loopTo = fileLics.MaxIndex - 1;
                                    for (i = 0; i <= loopTo; i++) {
                                        if (fileLics[i].LicIndex > 0) {
                                            System.Console.WriteLine(Strings.StrDup(78, "-"));
                                            System.Console.WriteLine(LicenseLineString(i, ref fileLics, myTools));
                                        }
                                    }
                                }
                            }
                        }
                    }
                } else {
                    if (LicenseFile == null) {
                        System.Console.WriteLine(cp.GetHelp());
                    } else {
                        System.Console.WriteLine("Set VALRETIA SE Tools Licenses");
                        System.Console.WriteLine("LicenseFile = " + LicenseFile);
                        try {
                            System.IO.FileInfo fInfo = new System.IO.FileInfo(LicenseFile);
                            if (fInfo.Exists) {
                                if (m_CurrentSEVersion > 0) {
                                    VALRETIATools_Licenses fileLics = new VALRETIATools_Licenses();
                                    string licInfo = ReadLicenseFile(LicenseFile);
                                    if (fileLics.EvaluateLicenseString(licInfo, m_CurrentSEVersion) > 0) {
                                        fileLics.ForceSEVersion(m_CurrentSEVersion);
                                        if (StoreNewLicenses(ref fileLics, ref myTools, SwitchOff)) {
                                            System.Console.WriteLine("Licenses stored");
                                        } else {
                                            System.Console.WriteLine("Need to be admin to store licenses");
                                        }
                                    } else {
                                        System.Console.WriteLine("Wrong license file:");
                                        if (fileLics.LicenseFileVersion < m_CurrentSEVersion) {
                                            System.Console.WriteLine("Invalid Solid Edge Version, License only valid up to version: " + fileLics.LicenseFileVersion.ToString());
                                        } else {
                                            System.Console.WriteLine("This is no valid VALRETIA license file: " + LicenseFile);
                                        }
                                    }
                                }
                            } else {
                                System.Console.WriteLine("File not found:  " + LicenseFile);
                            }
                        } catch (Exception) {
                            System.Console.WriteLine("File not found:  " + LicenseFile);
                        }
                    }
                }
            } else {
                System.Console.WriteLine(cp.GetHelp());
            }
        }

        private static int GetCurrentSEVersion(ref string VersionMessage) {
            SolidEdgeInstallData_VALRETIA.SEInstallData SEInstall = null;
            int xRet = 0;
            try {
                SEInstall = new SolidEdgeInstallData_VALRETIA.SEInstallDataClass();
                xRet = SEInstall.GetMajorVersion();
                VersionMessage = "Computer: " + LicenseCommandVB.My.MyProject.Computer.Name + ", installed Solid Edge Version: " + xRet.ToString();
            } catch (Exception) {
                VersionMessage = "Computer: " + LicenseCommandVB.My.MyProject.Computer.Name + ", installed Solid Edge Version unknown";
            }
            if (SEInstall != null) {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(SEInstall);
                SEInstall = null;
            }
            return xRet;
        }

        private static string LicenseHeaderString(VALRETIATools_Licenses thisLic) {
            string retStr = "Licenses for: " + Conversions.ToString(thisLic.LicenseVersion);
            if (thisLic.LicenseForm == "Demo") {
                retStr = retStr + "\r\nDemo: " + Strings.FormatDateTime(thisLic.LicenseValidFrom, DateFormat.ShortDate) + " - " + Strings.FormatDateTime(thisLic.LicenseValidTo, DateFormat.ShortDate);
            } else if (thisLic.LicenseForm == "Normal") {
                retStr = retStr + "\r\nNormal";
            }
            return retStr;
        }

        private static string LicenseLineString(int Idx, ref VALRETIATools_Licenses thisLics, SEAddinTools myTools) {
            string strTools = "";
            VALRETIATools_Licenses.tLicense thisLic = thisLics[Idx];
            if (!string.IsNullOrEmpty(thisLic.LicName)) {
                try {
                    strTools = thisLic.LicIndex.ToString() + "\t" + thisLic.LicShortName;
                    if (!myTools.ContainsKey(thisLic.LicIndex)) {
                        strTools = strTools + " Tool not found!";
                    } else {
                        if (myTools[thisLic.LicIndex].Enabled) {
                            strTools = strTools + "\tON  ";
                        } else {
                            strTools = strTools + "\tOFF ";
                        }
                        strTools = strTools + "\tName: " + myTools[thisLic.LicIndex].ToolName;
                        strTools = strTools + "\tSEVersion: " + myTools[thisLic.LicIndex].ToolSEVersion.ToString();
                        if (m_CurrentSEVersion == myTools[thisLic.LicIndex].ToolSEVersion) {
                            strTools = strTools + "\tOK";
                        } else {
                            strTools = strTools + "\t! wrong version !";
                        }
                        if (verbose) {
                            strTools = strTools + "\r\n\tAsmName: " + myTools[thisLic.LicIndex].AssName;
                            strTools = strTools + "\r\n\tVersion: " + myTools[thisLic.LicIndex].VersionString;
                        }
                    }
                } catch (System.Exception ex) {
                    return "Exception: " + ex.Message;
                }
            }
            return strTools;
        }

        private static string ReadLicenseFile(string FileName) {
            string licInfo;
            System.IO.FileStream fStream = new System.IO.FileStream(FileName, System.IO.FileMode.Open, System.IO.FileAccess.Read);
            System.IO.StreamReader fReader = new System.IO.StreamReader(fStream);
            string tmpInfo = "";
            do
                licInfo = fReader.ReadLine();
            while (licInfo.StartsWith(";"));
            while (!fReader.EndOfStream) {
                tmpInfo = tmpInfo + "#" + fReader.ReadLine();
            }

            fReader.Close();
            fStream.Close();
            licInfo = MOD_Crypt.DecryptText(licInfo) + tmpInfo;
            return licInfo;
        }

        private static bool StoreNewLicenses(ref VALRETIATools_Licenses thisFileLics, ref SEAddinTools thisTools, string SwitchOff) {
            bool xRet = false;
            if (thisTools == null) {
                return false;
            }
            int i;
            for (i = 0; i <= thisTools.Count - 1; i++) {
                thisTools.Values[i].Enabled = true;
            }
            if (SwitchOff != null) {
                string[] OffNumbers = SwitchOff.Split(':');
                System.Console.WriteLine("Switch tools off= " + SwitchOff);
                int j;
                var loopTo = OffNumbers.Count() - 1;
                for (j = 0; j <= loopTo; j++) {
                    try {
                        int ToolNumber = Conversions.ToInteger(OffNumbers[j]);
                        if (thisTools.ContainsKey(ToolNumber)) {
                            thisTools.Values[thisTools.IndexOfKey(ToolNumber)].Enabled = false;
                        }
                    } catch (Exception) {
                        System.Console.WriteLine("Wrong Tool Number: \"" + OffNumbers[j] + "\"");
                    }
                }
            }
            if (verbose) {
                System.Console.WriteLine(Conversions.ToString(thisTools.Count) + " tools installed");
                System.Console.WriteLine(LicenseHeaderString(thisFileLics));
                {
                    int i0 = 0;
                    int loopTo1 = thisFileLics.LicenseCount - 1;
                    for (i0 = 0; i0 <= loopTo1; i0++) {
                        if (thisFileLics[i0].LicIndex > 0) {
                            System.Console.WriteLine(Strings.StrDup(78, "-"));
                            System.Console.WriteLine(LicenseLineString(i0, ref thisFileLics, thisTools));
                        }
                    }
                }
            }
            if (thisFileLics.LicenseVersion > 0) {
                xRet = thisFileLics.SaveAllLicenses();
                if (xRet) {
                    {
                        int i0 = 0;
                        int loopTo2 = thisTools.Count - 1;
                        for (i0 = 0; i0 <= loopTo2; i0++) {
                            int thisToolNumber = thisTools.Values[i0].ToolIndex;
                            int thisToolsVersion = thisTools[thisToolNumber].ToolSEVersion;
                            if (thisToolsVersion == 0 | thisToolsVersion == m_CurrentSEVersion) {
                                SEAddinToolInfo.SetEnabled(thisTools.Values[thisTools.IndexOfKey(thisToolNumber)].Enabled, thisTools[thisToolNumber].ToolShortName, thisToolsVersion, m_CurrentSEVersion);
                                if (!thisTools.Values[thisTools.IndexOfKey(thisToolNumber)].Enabled) {
                                    System.Console.WriteLine(string.Format("Tool {0} \"{1}\" disabled", thisToolNumber, thisTools[thisToolNumber].ToolShortName));
                                }
                            } else {
                                System.Console.WriteLine(string.Format("Tool \"{0}\" has wrong version {1}, disabled", thisTools[thisToolNumber].ToolShortName, thisToolsVersion));
                                SEAddinToolInfo.SetEnabled(false, thisTools.Values[thisTools.IndexOfKey(thisToolNumber)].ToolShortName, m_CurrentSEVersion, m_CurrentSEVersion);
                            }
                        }
                    }
                }
            }
            return xRet;
        }

        private static bool showHelp;
        private static bool query;
        private static bool verbose;
        private static string LicenseFile;
        private static string SwitchOff;
        private static int m_CurrentSEVersion;
        private static string m_SEVersionMessage;
        private static int m_FileSEVersion;
        private static string globalPath = "";
    }

    internal static class MOD_Crypt {
        static MOD_Crypt() { }

        public static string CryptText(string PlainText) {
            byte[] encoded;
            string Encrypted;
            System.Security.Cryptography.CryptoStream EncrStream;
            System.IO.MemoryStream DStream;
            System.Security.Cryptography.AesManaged myAES;
            System.Security.Cryptography.Rfc2898DeriveBytes EncrKey;
            string strPassword = RString(Password);
            myAES = new System.Security.Cryptography.AesManaged();
            byte[] mySalt;
            mySalt = new byte[] { 0, 0, 0, 0, 0, 0, 0, 0 };
            EncrKey = new System.Security.Cryptography.Rfc2898DeriveBytes(strPassword, mySalt);
            myAES.Key = EncrKey.GetBytes(myAES.Key.Length);
            myAES.IV = EncrKey.GetBytes(myAES.IV.Length);
            DStream = new System.IO.MemoryStream();
            EncrStream = new System.Security.Cryptography.CryptoStream(DStream, myAES.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write);
            encoded = System.Text.Encoding.UTF8.GetBytes(PlainText);
            EncrStream.Write(encoded, 0, encoded.Length);
            EncrStream.Close();
            Encrypted = System.Convert.ToBase64String(DStream.ToArray());
            return Encrypted;
        }

        public static string DecryptText(string CryptedText) {
            byte[] Decoded;
            System.Security.Cryptography.CryptoStream DecrStream;
            string Decrypted;
            System.IO.MemoryStream DStream;
            System.Security.Cryptography.AesManaged myAES;
            System.Security.Cryptography.Rfc2898DeriveBytes DecrKey;
            string strPassword = RString(Password);
            myAES = new System.Security.Cryptography.AesManaged();
            byte[] mySalt;
            mySalt = new byte[] { 0, 0, 0, 0, 0, 0, 0, 0 };
            DecrKey = new System.Security.Cryptography.Rfc2898DeriveBytes(strPassword, mySalt);
            myAES.Key = DecrKey.GetBytes(myAES.Key.Length);
            myAES.IV = DecrKey.GetBytes(myAES.IV.Length);
            DStream = new System.IO.MemoryStream();
            DecrStream = new System.Security.Cryptography.CryptoStream(DStream, myAES.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Write);
            try {
                Decoded = System.Convert.FromBase64String(CryptedText);
                DecrStream.Write(Decoded, 0, Decoded.Length);
                DecrStream.Close();
                Decrypted = System.Text.Encoding.UTF8.GetString(DStream.ToArray());
            } catch (Exception) {
                Decrypted = "*****";
            }
            return Decrypted;
        }

        private static string RString(string StrIn) {
            int i;
            string RString = "";
            int strLength = StrIn.Length;
            int loopTo = strLength;
            for (i = 1; i <= loopTo; i++) {
                RString = RString + Conversions.ToString(StrIn[strLength - i]);
            }

            return RString;
        }

        private const string Password = "<LICENSE_PASSWORD>";
    }
}

namespace LicenseCommandVB.My.Resources {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [Microsoft.VisualBasic.CompilerServices.StandardModule]
    [Microsoft.VisualBasic.HideModuleName]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    internal sealed class Resources {
        private static global::System.Resources.ResourceManager resourceMan;

        private static global::System.Globalization.CultureInfo resourceCulture;

        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("LicenseCommandVB.Resources", typeof(Resources).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }

        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        internal static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }

            set {
                resourceCulture = value;
            }
        }
    }
}

namespace LicenseCommandVB.My {

    internal static class MyProject {
        internal static readonly global::Microsoft.VisualBasic.ApplicationServices.ConsoleApplicationBase Application = new global::Microsoft.VisualBasic.ApplicationServices.ConsoleApplicationBase();
        internal static readonly global::Microsoft.VisualBasic.Devices.Computer Computer = new global::Microsoft.VisualBasic.Devices.Computer();
    }

    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
    internal sealed class MySettings : global::System.Configuration.ApplicationSettingsBase {
        private static MySettings defaultInstance = ((MySettings)(global::System.Configuration.ApplicationSettingsBase.Synchronized(new MySettings())));

        public static MySettings Default {
            get {
                return defaultInstance;
            }
        }
    }
}
namespace LicenseCommandVB.My {
    [global::Microsoft.VisualBasic.HideModuleName(), global::System.Diagnostics.DebuggerNonUserCode(), global::Microsoft.VisualBasic.CompilerServices.StandardModule()]
    internal sealed class MySettingsProperty {

        [global::System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")]
        internal static global::LicenseCommandVB.My.MySettings Settings {
            get {
                return global::LicenseCommandVB.My.MySettings.Default;
            }
        }
    }
}
