using System;
using System.Collections.Generic;
using System.Reflection;
using Microsoft.Win32;

namespace SyvoVel
{
    /// <summary>
    /// Benutzereinstellungen: Config wird beim Erzeugen aus dem Registry-Schlüssel
    /// HKEY_CURRENT_USER\Software\ + ToolBase.RegistryPath() gelesen (ein Wert je Eigenschaft),
    /// SaveMyUserChanges schreibt sie dorthin zurück. Fehlt ein Wert, bleibt der Vorgabewert.
    /// </summary>
    internal class CustomOptions
    {
        /// <summary>
        /// Der Name CustomOptions.Configuration führt auf die vorhandene Klasse Configuration
        /// (samt ihrer Enums FileSuffix, FileType, TypeOfCalculationValue).
        /// </summary>
        internal class Configuration : SyvoVel.Configuration { }

        internal Configuration Config = new Configuration();

        private static string KeyName
        {
            get { return @"Software\" + ToolBase.RegistryPath(); }
        }

        public CustomOptions()
        {
            try
            {
                using (RegistryKey Key = Registry.CurrentUser.OpenSubKey(KeyName))
                {
                    if (Key == null) return;
                    foreach (PropertyInfo Prop in typeof(SyvoVel.Configuration).GetProperties())
                    {
                        object Value = Key.GetValue(Prop.Name);
                        if (Value == null) continue;
                        try
                        {
                            Prop.SetValue(Config, FromText(Prop.PropertyType, Value.ToString()), null);
                        }
                        catch { }   // unlesbarer Wert: Vorgabe bleibt
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Speichert alle Einstellungen unter dem Registry-Schlüssel des Tools.
        /// </summary>
        public void SaveMyUserChanges()
        {
            using (RegistryKey Key = Registry.CurrentUser.CreateSubKey(KeyName))
            {
                foreach (PropertyInfo Prop in typeof(SyvoVel.Configuration).GetProperties())
                {
                    object Value = Prop.GetValue(Config, null);
                    if (Value is List<int>)
                    {
                        Value = string.Join(";", ((List<int>)Value).ConvertAll(i => i.ToString()).ToArray());
                    }
                    Key.SetValue(Prop.Name, Value == null ? "" : Value.ToString());
                }
            }
        }

        private static object FromText(Type PropType, string Text)
        {
            if (PropType == typeof(List<int>))
            {
                return new List<int>(Array.ConvertAll(Text.Split(';'), int.Parse));
            }
            if (PropType.IsEnum)
            {
                return Enum.Parse(PropType, Text);
            }
            return Convert.ChangeType(Text, PropType, System.Globalization.CultureInfo.InvariantCulture);
        }
    }
}
