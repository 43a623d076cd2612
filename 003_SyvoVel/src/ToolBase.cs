/*
 * Holds the tool's fixed identity constants and a few stateless static helpers. These find the
 * language folder from a start directory, build the settings key path, decide from a list row's
 * text colour whether the row takes part in the calculation, and release COM references.
 */
using System;
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace SyvoVel
{
    internal sealed class ToolBase
    {
        public const int MY_SE_VERSION = 107;
        public const int MY_TOOL_INDEX = 5;
        public const string MY_SHORT_NAME = "CamMod";
        public const string MY_NAME = "CAM Modeller";
        public const string MY_DESC = "Aus Maß Toleranzen ein Mindest-/Höchst-/Mittelmodell erzeugen";

        public const string MY_TOOL_UID = "{B3CA5138-A622-492d-B9E8-E15FEBFE5B96}";
        public const string MY_TOOL_DEFAULT_LANGUAGE = "de-DE";

    	
        /// <summary>
        /// Win32 call that gives a window a new parent window; it returns the previous parent
        /// handle, or IntPtr.Zero when it fails.
        /// </summary>
        [DllImport("user32.dll")]
        internal static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);

    	internal static string GetLanguageSource(string Startpath)
    	{
            DirectoryInfo di;
            string langpath;
            string langfolder = "";

            // --- Suche nach einem Languagepfad ausgehend vom GET_PATH
            di = new DirectoryInfo(Startpath);

            // A start folder named "tools" in any letter case is stepped up one level, so
            // "App\Tools" gives "App\Languages" while "App\Bin" gives "App\Bin\Languages".
            if (di.Name.ToLower() == "tools")
            {
                langpath = di.Parent.FullName;
            }
            else
            {
                langpath = di.FullName;
            }

            langpath = langpath + @"\Languages";
            langfolder = langpath;

    	    di = null;
    	
    		return langfolder;
    	}
        
        internal static string RegistryPath()
        {
            // With the current constants the string ends in "Version 107\Tools\CamMod"; it carries
            // no hive prefix.
            return @"VALRETIA\SE Tools\Version " + MY_SE_VERSION + @"\Tools\" + MY_SHORT_NAME;
        }

        /// <summary>
        /// Ermittelt, ob in der aktuellen Zeile mit der verarbeitet werden soll
        /// </summary>
        /// <returns>True/False</returns>
        internal static bool DoCalculate(ListViewItem LVItem)
        {
            // Color's == operator also compares the known-colour identity, so a colour built from
            // the same ARGB values as Green does not count here.
            if (LVItem.ForeColor == System.Drawing.Color.Green|| LVItem.ForeColor == Color.DarkBlue)
            {
                return true;
            }
            else
            {
                return false;
            }
        }

        internal static void ReleaseCOM(object thisObject)
        {
            if ((thisObject != null) )
            {
                // Decrements the runtime wrapper's reference count; a null argument is skipped
                // instead of reaching this call.
                Marshal.ReleaseComObject(thisObject);
            }
        }
    }
}
