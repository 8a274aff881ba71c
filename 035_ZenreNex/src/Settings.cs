/*
 * Holds user preferences and stores them as a JSON text file in a subfolder of the roaming
 * application-data folder. Initialize must run first to resolve that path. LoadConfig then
 * deserializes the file into a temporary Settings through JSONTools and copies the matching
 * properties onto this instance. SaveConfig serializes this instance back to the same file.
 */
using System;
using System.IO;

namespace ZenreNex
{
    public class Settings
    {
        private string folder = "QDVToolsForExcel";
        private string name = "config.txt";


        /// <summary>
        /// Full path of the config file, which stays null until Initialize runs. Before that,
        /// File.Exists returns false for it, so LoadConfig loads nothing and SaveConfig writes
        /// nothing.
        /// </summary>
        private string configFileName;
        public string LastAppUsed { get; set; }
        public bool AutoCreateZonesAfterImport { get; set; }
        public int PricingToolPaneWidth { get; set; }
        public int PricingVisualAlertNonOk { get; set; }
        public int PricingVisualAlertFontColor { get; set; }
        public int PricingVisualAlertBackColor { get; set; }
        public bool LoadQDVInterfaceAtStartup { get; set; }

        /// <summary>
        /// These initializers supply the starting colour values as integers, and LoadConfig
        /// overwrites them with whatever the deserialized object holds.
        /// </summary>
        public int PricingAreaTargetDescFontColor { get; set; } = -1;
        public int PricingAreaTargetDescBackColor { get; set; } = -16777216;
        public int PricingAreaTargetValueFontColor { get; set; } = -1;
        public int PricingAreaTargetValueBackColor { get; set; } = -16777216;
        public int PricingLastLevelTargetDescFontColor { get; set; } = -8388544;
        public int PricingLastLevelTargetDescBackColor { get; set; } = -4144960;
        public int PricingLastLevelTargetValueFontColor { get; set; } = -8372224;
        public int PricingLastLevelTargetValueBackColor { get; set; } = -4868758;
        public int PricingTotalTargetDescFontColor { get; set; } = -256;
        public int PricingTotalTargetDescBackColor { get; set; } = -12582848;
        public int PricingTotalTargetValueFontColor { get; set; } = -8323073;
        public int PricingTotalTargetValueBackColor { get; set; } = -12582784;
        public decimal PricingTotalLightCoefficientTarget { get; set; } = 0.7M;

        public void Initialize()
        {
            // Only the first call computes the path; later calls change nothing.
            if (String.IsNullOrEmpty(configFileName))
            {
                string dirConfig = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData);
                dirConfig = Path.Combine(dirConfig, folder);
                // The folder is created up front so that a later File.WriteAllText in SaveConfig
                // has a directory to write into.
                if (!Directory.Exists(dirConfig))
                    Directory.CreateDirectory(dirConfig);
                configFileName = Path.Combine(dirConfig, name);
            }
        }

        public void LoadConfig()
        {
            string input = "";
            if (File.Exists(configFileName))
                input = File.ReadAllText(configFileName);

            // A missing or empty file leaves every property at its current value.
            if (!string.IsNullOrEmpty(input))
            {
                Settings newsettings = JSONTools.FromJSONString<Settings>(input);
                // Copying onto this, instead of swapping objects, keeps every existing reference
                // to this instance seeing the loaded values.
                CopyProperties(newsettings, this);
            }
        }

        public void SaveConfig()
        {
            string serialize = JSONTools.ToJSONString(this);
            if (!string.IsNullOrEmpty(configFileName))
            {
                // Any exception while writing is swallowed, so SaveConfig never throws to its
                // caller.
                try
                {
                    File.WriteAllText(configFileName, serialize);
                }
                catch { }
            }
        }

        internal static void CopyProperties(object source, object dest)
        {
            // For each source property, the first destination property with the same name and the
            // same type receives its value, and the inner loop then stops. Properties that exist
            // on one side only, or differ in type, are skipped.
            var srcprops = source.GetType().GetProperties();
            var destprops = dest.GetType().GetProperties();
            foreach (var p in srcprops)
                foreach (var d in destprops)
                    if (p.Name == d.Name && p.PropertyType == d.PropertyType)
                    {
                        d.SetValue(dest, p.GetValue(source));
                        break;
                    }
        }

    }
}
