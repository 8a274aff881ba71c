/*
 * Supports an Excel add-in that prepares spreadsheet styles and reads column definitions from a
 * connected estimate. RepartManagement opens the estimate named by a stored parameter, copies the
 * mnemonic and display name of each WBS and Minutes column into parameters as JSON text, and then
 * closes it. QDVStylesInExcel adds a fixed set of named cell styles to a workbook, taking most of
 * the target colours from the global settings. RepartParameterObject, with its range types, holds
 * property-grid settings that can be written to JSON. The grid helpers decide the order of those
 * properties, translate their labels and paint their cells. Logging sends log4net output to a
 * size-limited rolling file under the user's application data folder.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Reflection;
using Excel = Microsoft.Office.Interop.Excel;
using Office = Microsoft.Office.Core;
using Microsoft.Office.Tools.Excel;
using Microsoft.Office.Tools;
using log4net;
using log4net.Config;
using System.ComponentModel;
using log4net.Repository.Hierarchy;
using System.IO;
using log4net.Layout;
using log4net.Appender;
using log4net.Core;
using DevExpress.XtraBars.Docking;
using Newtonsoft.Json;
using System.Globalization;
using System.Resources;
using Newtonsoft.Json.Linq;
using System.Data;
using Ixdaza.UserApi;
using IColumnMapping = Ixdaza.UserApi.IColumnMapping;
using Color = System.Drawing.Color;
using SpreadsheetGear;
using DevExpress.XtraEditors;
using System.Text;
using System.Runtime.InteropServices.ComTypes;

namespace ZenreNex
{
    /// <summary>
    /// Thin extension wrappers over Json.NET with its default settings. ReadColumnsFromEstimate
    /// uses ToJSONString to turn its string lists into parameter values.
    /// </summary>
    public static class JSONTools
    {
        /// <summary>
        /// Works on any type, because it is an unconstrained generic extension, so even a plain
        /// string gets serialized as a quoted JSON string.
        /// </summary>
        public static string ToJSONString<T>(this T input)
        {
            return JsonConvert.SerializeObject(input);
        }

        /// <summary>
        /// The reverse of ToJSONString: the caller picks the target type, for example
        /// "[\"A\",\"B\"]".FromJSONString&lt;List&lt;string&gt;&gt;() gives a list of two strings.
        /// </summary>
        public static T FromJSONString<T>(this string stringToDeserialize)
        {
            return JsonConvert.DeserializeObject<T>(stringToDeserialize);
        }
    }

    public static class Logging
    {
        /// <summary>
        /// Rebuilds the root logger from nothing, so calling it a second time replaces the earlier
        /// appenders instead of adding to them.
        /// </summary>
        public static void Setup()
        {
            var hierarchy = (Hierarchy)LogManager.GetRepository();
            // Clears the existing root appenders first, so each message is not written twice after
            // a repeated setup.
            hierarchy.Root.RemoveAllAppenders();

            //setup the appender using the layout
            var patternLayout = new PatternLayout()
            {
                ConversionPattern = "%date [%thread] %level %logger - %message%newline"
            };
            // log4net layouts and appenders read their properties only when ActivateOptions runs,
            // so this call has to come after the pattern is set.
            patternLayout.ActivateOptions();

            // If %APPDATA% is not defined, ExpandEnvironmentVariables leaves the text unchanged,
            // and the path below is then built from the literal token.
            var logFileLocation = System.Environment.ExpandEnvironmentVariables("%APPDATA%");
            if (!logFileLocation.EndsWith("\\"))
                logFileLocation += "\\";

            // The log therefore lives in a QDV subfolder of the expanded folder, for example
            // "C:\Users\x\AppData\Roaming\" becomes "...\Roaming\QDV\ZenreNex.txt".
            logFileLocation = logFileLocation + "QDV\\ZenreNex.txt";

            // Rolls by size only: when the file reaches 5 MB it is renamed to a numbered backup,
            // and at most five backups are kept. StaticLogFileName keeps the file being written
            // always under the same name.
            var roller = new RollingFileAppender()
            {
                AppendToFile = true,
                File = logFileLocation,
                Layout = patternLayout,
                MaxSizeRollBackups = 5,
                MaximumFileSize = "5MB",
                RollingStyle = RollingFileAppender.RollingMode.Size,
                Encoding = System.Text.Encoding.UTF8,
                StaticLogFileName = true
            };
            // Activation opens the file, so the appender is ready before it is attached to the
            // root.
            roller.ActivateOptions();
            hierarchy.Root.AddAppender(roller);

            // Level.All lets every message through, from debug up to fatal.
            hierarchy.Root.Level = Level.All;
            hierarchy.Configured = true;

            // Marks the repository configured through BasicConfigurator, which also attaches
            // log4net's default console appender next to the rolling file.
            BasicConfigurator.Configure(hierarchy);
        }
    }

    class clPropertyGridEx
    {
    }

    /// <summary>
    /// A type converter that expands an object in a property grid and returns its properties
    /// ordered by PropertyOrderAttribute, not alphabetically.
    /// </summary>
    public class PropertySorter : ExpandableObjectConverter
    {
        public override bool GetPropertiesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        /// <summary>
        /// Pairs each property name with its order number, sorts the pairs, and then asks the
        /// collection to sort itself by that name sequence. TypeDescriptor's Sort(string[]) puts
        /// the listed names first, in the order given.
        /// </summary>
        public override PropertyDescriptorCollection GetProperties(ITypeDescriptorContext context, Object value, Attribute[] attributes)
        {
            PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(value, attributes);
            ArrayList orderedProperties = new ArrayList();

            foreach (PropertyDescriptor pd in pdc)
            {
                // A property may carry no order attribute. The indexer then returns null and the
                // else branch gives that property order 0.
                Attribute attribute = pd.Attributes[typeof(PropertyOrderAttribute)];
                if (null != attribute)
                {
                    PropertyOrderAttribute poa = (PropertyOrderAttribute)attribute;
                    orderedProperties.Add(new PropertyOrderPair(pd.Name, poa.Order));
                }
                else
                {
                    orderedProperties.Add(new PropertyOrderPair(pd.Name, 0));
                }
            }

            // The ArrayList sort uses PropertyOrderPair's own comparison, so the final order
            // depends on how that type compares order numbers and names.
            orderedProperties.Sort();

            ArrayList propertyNames = new ArrayList();
            foreach (PropertyOrderPair pop in orderedProperties)
            {
                propertyNames.Add(pop.Name);
            }

            // Changes the descriptor order only. The properties and their values stay the same.
            return pdc.Sort((string[])propertyNames.ToArray(typeof(string)));
        }
    }

    //This attribute localized properties of RepartParameterObject
    public class CustomDisplayNameAttribute : DisplayNameAttribute
    {
        /// <summary>
        /// The string passed in is a resource key such as "pgRepartSheetToDuplicate", not the text
        /// shown to the user.
        /// </summary>
        public CustomDisplayNameAttribute(string displayName) : base(displayName) { }

        /// <summary>
        /// Looks the key up again on every read, so the label follows the resource culture that is
        /// active when the grid asks for it.
        /// </summary>
        public override string DisplayName
        {
            get
            {
                return PropertyGridCustomLocalizer.GetLocalizedString(base.DisplayName);
            }
        }
    }

    public static class PropertyGridCustomLocalizer
    {
        /// <summary>
        /// Maps a known key to its generated resource property, which resolves the text for the
        /// current UI culture. Each new key needs both a resource entry and a case here.
        /// </summary>
        public static string GetLocalizedString(string name)
        {
            switch (name)
            {
                //RepartParameterObject
                case "PropertyGridWorkbooksName": return ZenreNex.Properties.Resources.PropertyGridWorkbooksName;
                case "PropertyGridDescription": return ZenreNex.Properties.Resources.PropertyGridDescription;
                case "PropertyGridWorkbooksPath": return ZenreNex.Properties.Resources.PropertyGridWorkbooksPath;
                case "PropertyGridWorksheetsName": return ZenreNex.Properties.Resources.PropertyGridWorksheetsName;
                case "PropertyGridManualZone": return ZenreNex.Properties.Resources.PropertyGridManualZone;
                case "PropertyGridDepthArea": return ZenreNex.Properties.Resources.PropertyGridDepthArea;
                case "PropertyGridItemArea": return ZenreNex.Properties.Resources.PropertyGridItemArea;
                case "PropertyGridDescriptionArea": return ZenreNex.Properties.Resources.PropertyGridDescriptionArea;
                case "PropertyGridValueArea": return ZenreNex.Properties.Resources.PropertyGridValueArea;
                case "PropertyGridValueFormat": return ZenreNex.Properties.Resources.PropertyGridValueFormat;

                //Repart parameters
                case "pgRepartSheetToDuplicate": return ZenreNex.Properties.Resources.pgRepartSheetToDuplicate;
            }

            // Any key without a case, including null, falls through to this fixed placeholder, so
            // a missing entry shows up visibly in the grid.
            return "TO BE TRANSLATED";
        }
    }

    /// <summary>
    /// Define the internal styles (used by routines, and not translatable)
    /// These styles are not visible in Excel on existing cells (even selected), hence the "internal" naming
    /// </summary>
    public static class QDVStylesInExcel
    {
        /// <summary>
        /// The static constructor assigns this logger a second time, which is allowed because
        /// static readonly fields may be set there.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        private static string TemplatePath;
        private static Double _NormalFontSize = 0;

        /// <summary>
        /// Runs on first use of the class and reads the Excel application through
        /// Globals.ThisAddIn, so the add-in has to be loaded before any style method is called.
        /// </summary>
        static QDVStylesInExcel()
        {
            log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);
            TemplatePath = Globals.ThisAddIn.Application.TemplatesPath;
        }

        /// <summary>
        /// Adds each named style only when the workbook lacks it. Existing styles keep their
        /// current formatting, so changing the settings colours later does not restyle a workbook
        /// that already has these names.
        /// </summary>
        public static void CheckStylesAndCreate(Excel.Workbook Wb)
        {
            // To prevent error, we limit the number of style handled by the worksheet
            if (Wb.Styles.Count > 200)
            {
                // Above 200 styles nothing is created. The refusal is logged and shown in the
                // Excel status bar, and the later code can no longer assume the styles exist.
                String message = String.Format("The workbook {0} has too many styles : {1}", Wb.Name, Wb.Styles.Count);
                log.Error(message);
                Global.ExcelStatusBarWrite(message);
                return;
            }

            Excel.Style s = null;

            //Repart source color scheme
            if (!CheckStyle(Wb, "QDVSourceCommon0", out s))
            {
                // Excel expects OLE colours, so each System.Drawing colour goes through
                // ColorTranslator.ToOle before it is assigned.
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                s.Font.Bold = true;
            }

            // Source level 1 has the same white bold text as level 0 but a different solid
            // background.
            if (!CheckStyle(Wb, "QDVSourceCommon1", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.DarkSlateBlue);
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                s.Font.Bold = true;
            }

            // Creates QDVSourceCommon2 to QDVSourceCommon7, six styles with one pale fill and
            // plain black text, so levels 2 and deeper look the same on the source side.
            for (int levelInxtw0 = 2; levelInxtw0 < 8; levelInxtw0++)
            {
                String styleName = "QDVSourceCommon" + levelInxtw0.ToString();

                if (!CheckStyle(Wb, styleName, out s))
                {
                    s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(255, 242, 204));
                    s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                    s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                    s.Font.Bold = false;
                }
            }

            // The source column styles follow the same level numbering as the common styles: 0 and
            // 1 are bold headers, and deeper levels are plain.
            if (!CheckStyle(Wb, "QDVSourceColumn0", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                s.Font.Bold = true;
            }

            if (!CheckStyle(Wb, "QDVSourceColumn1", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(166, 166, 166));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                s.Font.Bold = true;
            }

            // Option level 1 matches column level 1 except that it is italic.
            if (!CheckStyle(Wb, "QDVSourceOption1", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(166, 166, 166));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                s.Font.Bold = true;
                s.Font.Italic = true;
            }

            // One pass creates both QDVSourceColumnN and QDVSourceOptionN for N from 2 to 7. They
            // differ only in italics.
            for (int levelInxtw0 = 2; levelInxtw0 < 8; levelInxtw0++)
            {
                String styleName = "QDVSourceColumn" + levelInxtw0.ToString();

                if (!CheckStyle(Wb, styleName, out s))
                {
                    s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                    s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                    s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                    s.Font.Bold = false;
                }

                styleName = "QDVSourceOption" + levelInxtw0.ToString();

                if (!CheckStyle(Wb, styleName, out s))
                {
                    s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                    s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                    s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                    s.Font.Bold = false;
                    s.Font.Italic = true;
                }
            }

            // The title font size is derived from NormalFontSize, so it depends on what that
            // method returns for this workbook.
            if (!CheckStyle(Wb, "QDVSourceCommonTitleMain", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                s.Font.Bold = true;
                s.Font.Size = NormalFontSize(Wb) * 2;
            }

            //Repart target color scheme
            Color ColorTarget = Color.FromArgb(Global.settings.PricingLastLevelTargetDescBackColor);

            // The last-level target styles take all their colours from Global.settings. The
            // settings hold packed ARGB integers, which Color.FromArgb unpacks.
            if (!CheckStyle(Wb, "QDVTargetCommonLastLevel", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingLastLevelTargetDescBackColor));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingLastLevelTargetDescFontColor));
                s.Font.Bold = false;
                s.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
            }

            // Value cells are right-aligned and description cells left-aligned, here and in the
            // target styles below.
            if (!CheckStyle(Wb, "QDVTargetColumnLastLevel", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingLastLevelTargetValueBackColor));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingLastLevelTargetValueFontColor));
                s.Font.Bold = false;
                s.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
            }

            // Target level 0 uses the area colour settings. Level 1 uses the total colour
            // settings, and those also seed levels 2 to 7.
            if (!CheckStyle(Wb, "QDVTargetCommon0", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingAreaTargetDescBackColor));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingAreaTargetDescFontColor));
                s.Font.Bold = true;
            }

            if (!CheckStyle(Wb, "QDVTargetCommon1", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetDescBackColor));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetDescFontColor));
                s.Font.Bold = true;
                s.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
            }

            // Each deeper target level passes the total background through SystemEx.TransformColor
            // with a factor that grows with depth: level 2 uses 1 times
            // PricingTotalLightCoefficientTarget and level 7 uses 6 times it.
            for (int levelInxtw0 = 2; levelInxtw0 < 8; levelInxtw0++)
            {
                String styleName = "QDVTargetCommon" + levelInxtw0.ToString();

                if (!CheckStyle(Wb, styleName, out s))
                {
                    // Only the background changes with depth. The font colour stays the total
                    // description font colour at every level.
                    s.Interior.Color = System.Drawing.ColorTranslator.ToOle(SystemEx.TransformColor(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetDescBackColor), (levelInxtw0 - 1) * Global.settings.PricingTotalLightCoefficientTarget));
                    s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                    s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetDescFontColor));
                    s.Font.Bold = false;
                    s.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft;
                }
            }

            // Level 0 value cells take the area value colours and are bold and right-aligned.
            if (!CheckStyle(Wb, "QDVTargetColumn0", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingAreaTargetValueBackColor));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingAreaTargetValueFontColor));
                s.Font.Bold = true;
                s.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
            }

            if (!CheckStyle(Wb, "QDVTargetColumn1", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetValueBackColor));
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetValueFontColor));
                s.Font.Bold = true;
                s.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
            }

            // Value columns 2 to 7 follow the same depth rule as the description columns, starting
            // from the total value background. Example: level 4 uses 3 times the coefficient.
            for (int levelInxtw0 = 2; levelInxtw0 < 8; levelInxtw0++)
            {
                String styleName = "QDVTargetColumn" + levelInxtw0.ToString();

                if (!CheckStyle(Wb, styleName, out s))
                {
                    s.Interior.Color = System.Drawing.ColorTranslator.ToOle(SystemEx.TransformColor(Color.FromArgb(Global.settings.PricingTotalTargetValueBackColor), (levelInxtw0 - 1) * Global.settings.PricingTotalLightCoefficientTarget));
                    s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                    s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.FromArgb(Global.settings.PricingTotalTargetValueFontColor));
                    s.Font.Bold = false;
                    s.HorizontalAlignment = Excel.XlHAlign.xlHAlignRight;
                }
            }

            // Same look as the source title style, kept as a separate name on the target side.
            if (!CheckStyle(Wb, "QDVTargetCommonTitleMain", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black);
                s.Font.Bold = true;
                s.Font.Size = NormalFontSize(Wb) * 2;
            }

            // Light grey italic on white, at the normal size returned by NormalFontSize.
            if (!CheckStyle(Wb, "QDVTargetUnselected", out s))
            {
                s.Interior.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White);
                s.Interior.Pattern = Excel.XlPattern.xlPatternSolid;
                s.Font.Color = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.LightGray);
                s.Font.Bold = false;
                s.Font.Italic = true;
                s.Font.Size = NormalFontSize(Wb) * 1;
            }
        }

        /// <summary>
        /// Tries to add the style and reports whether it already existed. False means it was just
        /// created and s refers to it, ready for formatting. True means Styles.Add threw, for
        /// example because the name is taken, and s is null.
        /// </summary>
        public static bool CheckStyle(Excel.Workbook Wb, String StyleName, out Excel.Style s)
        {
            try
            {
                // Excel's Styles.Add raises an error for a name already in the workbook, and that
                // error is what marks an existing style here.
                s = Wb.Styles.Add(StyleName);
                return false;
            }
            catch (Exception)
            {
                // Every failure is reported as existing, not only a name clash, so callers skip
                // the formatting and never touch a null s.
                s = null;
                return true;
            }
        }

        /// <summary>
        /// Returns that normal style font size
        /// </summary>
        /// <returns></returns>
        public static Double NormalFontSize(Excel.Workbook Wb)
        {
            if(_NormalFontSize == 0)
            {
                Excel.Style s = null;
                QDVStylesInExcel.CheckStyle(Wb, "Normal", out s);
                if(s != null)
                    _NormalFontSize = s.Font.Size;
            }

            return 11;
        }
    }

    /// <summary>
    /// With OptOut, Json.NET writes every public property unless it is marked JsonIgnore. Each
    /// range entry is saved as its type and readable address, not as a live Excel range.
    /// </summary>
    [JsonObject(MemberSerialization.OptOut)]
    public class RepartParameterObject
    {
        /// <summary>
        /// The label comes from the localizer through the "pgRepartSheetToDuplicate" key. The other
        /// properties show their plain property names.
        /// </summary>
        [Category("Sheet Parameter")]
        [CustomDisplayName("pgRepartSheetToDuplicate")]
        [PropertyOrder(1)]
        public String SheetToDuplicate { get; set; } = "";

        /// <summary>
        /// The PropertyOrder values run from 1 to 19 across all properties, and PropertySorter
        /// reads them to order the grid. Category groups the rows under Sheet Parameter, WBS and
        /// Minutes.
        /// </summary>
        [Category("Sheet Parameter")]
        [PropertyOrder(2)]
        public RangeObject ColumnToDeleteDuringCopy { get; set; } = new RangeObject();

        //WBS Area
        [Category("WBS")]
        [PropertyOrder(3)]
        public RangeObjectWithCombo WbsItem { get; set; } = new RangeObjectWithCombo();
        /// <summary>
        /// Each WBS entry is a range plus a ComboChoice string. Every property starts with a fresh
        /// instance, so it is never null after construction.
        /// </summary>
        [Category("WBS")]
        [PropertyOrder(4)]
        public RangeObjectWithCombo WbsDescription { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(5)]
        public RangeObjectWithCombo WbsUnit { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(6)]
        public RangeObjectWithCombo WbsQuantity { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(7)]
        public RangeObjectWithCombo WbsExtraCol1 { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(8)]
        public RangeObjectWithCombo WbsExtraCol2 { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(9)]
        public RangeObjectWithCombo WbsExtraCol3 { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(10)]
        public RangeObjectWithCombo WbsExtraCol4 { get; set; } = new RangeObjectWithCombo();
        [Category("WBS")]
        [PropertyOrder(11)]
        public RangeObjectWithCombo WbsUnitarySellingPrice { get; set; } = new RangeObjectWithCombo();

        /// <summary>
        /// Unlike the column entries, the first line to duplicate is a plain RangeObject without a
        /// combo choice.
        /// </summary>
        [Category("WBS")]
        [PropertyOrder(12)]
        public RangeObject WbsFirstLineToDuplicate { get; set; } = new RangeObject();

        //Minutes Area
        [Category("Minutes")]
        [PropertyOrder(13)]
        public RangeObjectWithCombo MinutesColDescription { get; set; } = new RangeObjectWithCombo();
        /// <summary>
        /// The Minutes entries mirror the WBS ones but have no item or unit price columns.
        /// </summary>
        [Category("Minutes")]
        [PropertyOrder(14)]
        public RangeObjectWithCombo MinutesColUnit { get; set; } = new RangeObjectWithCombo();
        [Category("Minutes")]
        [PropertyOrder(15)]
        public RangeObjectWithCombo MinutesColQuantity { get; set; } = new RangeObjectWithCombo();
        [Category("Minutes")]
        [PropertyOrder(16)]
        public RangeObjectWithCombo MinutesExtraCol1 { get; set; } = new RangeObjectWithCombo();
        [Category("Minutes")]
        [PropertyOrder(17)]
        public RangeObjectWithCombo MinutesExtraCol2 { get; set; } = new RangeObjectWithCombo();
        [Category("Minutes")]
        [PropertyOrder(18)]
        public RangeObjectWithCombo MinutesExtraCol3 { get; set; } = new RangeObjectWithCombo();
        [Category("Minutes")]
        [PropertyOrder(19)]
        public RangeObjectWithCombo MinutesExtraCol4 { get; set; } = new RangeObjectWithCombo();
    }

    /// <summary>
    /// Describes a cell selection as a kind plus a readable address. Only these two values are
    /// stored.
    /// </summary>
    [JsonObject(MemberSerialization.OptOut)]
    public class RangeObject
    {
        /// <summary>
        /// Json.NET writes enums as integers by default, so these explicit values are what stored
        /// JSON holds. Renumbering them would change how saved objects are read back.
        /// </summary>
        public enum RangeObjecttype
        {
            Line = 0,
            Column = 1,
            Range = 2,
            MultipleLines = 3,
            MultipleColumns = 4,
            MultipleRanges = 5,
        }

        public RangeObjecttype ObjectType { get; set; }
        public String HumanReadableAddress { get; set; }
        /// <summary>
        /// The live Excel range cannot be written to JSON, so after deserialization Range is null
        /// until code resolves the address again.
        /// </summary>
        [JsonIgnore]
        public Excel.Range Range { get; set; }

    }

    /// <summary>
    /// Has the same shape as RangeObject plus a combo choice. Its nested enum is a separate type
    /// even though it has the same members.
    /// </summary>
    [JsonObject(MemberSerialization.OptOut)]
    public class RangeObjectWithCombo
    {
        public enum RangeObjecttype
        {
            Line = 0,
            Column = 1,
            Range = 2,
            MultipleLines = 3,
            MultipleColumns = 4,
            MultipleRanges = 5,
        }

        public RangeObjecttype ObjectType { get; set; }
        public String HumanReadableAddress { get; set; }
        /// <summary>
        /// Internal as well as ignored, so Json.NET leaves it out and it stays out of reach of code
        /// in other assemblies.
        /// </summary>
        [JsonIgnore]
        internal Excel.Range Range { get; set; }
        /// <summary>
        /// Starts empty instead of null, so string comparisons on a new instance work without a
        /// null check.
        /// </summary>
        public String ComboChoice { get; set; } = "";
    }

    /// <summary>
    /// Declares RangeObjectWithCombo as a type it can convert from and to, and leaves the actual
    /// conversion to the base TypeConverter.
    /// </summary>
    class RangeObjectWithComboConverter : TypeConverter
    {
        /// <summary>
        /// Accepts a RangeObjectWithCombo as a source type and defers any other type to the base
        /// rules.
        /// </summary>
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(RangeObjectWithCombo)) return true;
            return base.CanConvertFrom(context, sourceType);
        }
        public override object ConvertFrom(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value)
        {
            return base.ConvertFrom(context, culture, value);
        }

        /// <summary>
        /// The inner comparison repeats the outer test, so this returns true exactly when the
        /// destination is RangeObjectWithCombo.
        /// </summary>
        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            if (destinationType == typeof(RangeObjectWithCombo)) return destinationType == typeof(RangeObjectWithCombo);
            return base.CanConvertTo(context, destinationType);
        }
        public override object ConvertTo(ITypeDescriptorContext context, System.Globalization.CultureInfo culture, object value, Type destinationType)
        {
            return base.ConvertTo(context, culture, value, destinationType);
        }
        /// <summary>
        /// Any RangeObjectWithCombo instance counts as valid. Other values get the base check.
        /// </summary>
        public override bool IsValid(ITypeDescriptorContext context, object value)
        {
            if (value.GetType() == typeof(RangeObjectWithCombo)) return true;
            return base.IsValid(context, value);
        }
    }

    /// <summary>
    /// Draws the grid cell as a text box beside a combo box. There is no editing UI, because the
    /// edit style is None.
    /// </summary>
    class RangeObjectWithComboEditor : System.Drawing.Design.UITypeEditor
    {
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            return System.Drawing.Design.UITypeEditorEditStyle.None; // Does not use the drop down
        }

        /// <summary>
        /// Returning true makes the grid call PaintValue for the value cell.
        /// </summary>
        public override bool GetPaintValueSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        /// <summary>
        /// Splits the cell into two equal halves. Both halves start at the graphics origin and take
        /// half of the clip rectangle's right edge, not of e.Bounds.
        /// </summary>
        public override void PaintValue(System.Drawing.Design.PaintValueEventArgs e)
        {
            int CellX = 0, CellY = 0, TextWidth, CellHeight;
            // Example: a clip right edge of 200 gives a width of 100, so the text box covers x 0
            // to 100 and the combo covers x 100 to 200, both using the cell height.
            TextWidth = ((int)e.Graphics.ClipBounds.Right / 2);
            CellHeight = e.Bounds.Height;
            // text box portion regular Text box
            Rectangle drawRect1 = new Rectangle(CellX, CellY, TextWidth, CellHeight);
            // Always draws the fixed "Texte" caption. It does not show the property's actual
            // address or combo choice.
            TextBoxRenderer.DrawTextBox(e.Graphics,
                drawRect1,
                "Texte",
                new Font("Colibri",
                12, FontStyle.Regular),
                System.Windows.Forms.VisualStyles.TextBoxState.Normal);
            // combo portion on the right of the cell
            Rectangle drawRect2 = new Rectangle(TextWidth, CellY, TextWidth, CellHeight);
            // ComboBoxRenderer.DrawTextBox draws only the text field of a combo box with the
            // visual style, with no list attached.
            ComboBoxRenderer.DrawTextBox(e.Graphics, drawRect2,
                System.Windows.Forms.VisualStyles.ComboBoxState.Normal);
        }
    }

    /// <summary>
    /// This static class manage some Excel operation on the current estimate
    /// </summary>
    public static class RepartManagement
    {
        /// <summary>
        /// One logger is shared by the static members of this class.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType);

        /// <summary>
        /// Get the column of an estimate, being WBS and Minutes columns
        /// Store them in Parameters because they are needed by the Repart PropertyGrid, both control and PropertyGrid responding to the saveParameter event
        /// </summary>

        public static void ReadColumnsFromEstimate()
        {
            // These two dictionaries are local and start empty.
            Dictionary<String, List<RWColumnMapping>> ColumnMappingDictionnary = new Dictionary<string, List<RWColumnMapping>>();
            Dictionary<String, List<String>> ColumnMnemonicDictionnary = new Dictionary<string, List<string>>();

            //Check the connected estimate
            String QDVFileName = Global.goExcelCommonFeatures.ParameterGetAsString(Global.QDVXLS_ParamQDVFileName);
            // Without a connected estimate file name nothing happens, and the stored column lists
            // keep their previous values.
            if (!String.IsNullOrEmpty(QDVFileName))
            {
                // The open must succeed before myEstimate is read below, because every column
                // lookup goes through the opened estimate.
                try
                {
                    // A false return shows an error and stops. An exception is logged, shows the
                    // same error and also stops.
                    if (!Global.goDealWithEstimate.EstimateOpen(QDVFileName))
                    {
                        Global.MessageCritical(ZenreNex.Properties.Resources.ErrorWhileOpeningEstimate);
                        return;
                    }
                }
                catch (Exception e)
                {
                    log.Error("Error while opening the estimate " + QDVFileName, e);
                    Global.MessageCritical(ZenreNex.Properties.Resources.ErrorWhileOpeningEstimate);
                    return;
                }

                //Get the "WBS" columns
                List<String> wbsMnemo = new List<string>();
                List<String> wbsHeader = new List<string>();

                // The mnemonic and header lists are filled in the same loop, so index i in one
                // matches index i in the other. Code reading them back can pair them by position.
                foreach (IColumnMapping wbsColumn in Global.goDealWithEstimate.myEstimate.CurrentVersion.Wbs.ColumnMappings)
                {
                    wbsMnemo.Add(wbsColumn.Mnemonic);
                    wbsHeader.Add(wbsColumn.DisplayName);
                }
                // Stored as JSON arrays of strings, so readers must use
                // FromJSONString<List<string>> or an equivalent to get the lists back.
                Global.ParameterSet(Global.Repart_WBSMnemonicList, wbsMnemo.ToJSONString());
                Global.ParameterSet(Global.Repart_WBSHeaderList, wbsHeader.ToJSONString());

                //Get the "Minutes" columns
                List<IColumnMapping> minutesColList = Global.goDealWithEstimate.myEstimate.MinutesColumnMappings;

                // Built the same way as the WBS lists, from the estimate's Minutes column
                // mappings, with positions kept aligned.
                List<String> minMnemo = new List<string>();
                List<String> minHeader = new List<string>();

                // An empty mapping list stores "[]" for both parameters.
                foreach (IColumnMapping minutesColumn in minutesColList)
                {
                    minMnemo.Add(minutesColumn.Mnemonic);
                    minHeader.Add(minutesColumn.DisplayName);
                }
                // Both Minutes parameters are written only after the WBS ones, and the estimate is
                // closed after all four.
                Global.ParameterSet(Global.Repart_MinutesMnemonicList, minMnemo.ToJSONString());
                Global.ParameterSet(Global.Repart_MinutesHeaderList, minHeader.ToJSONString());

                // Closing happens only after a normal run. The early returns above leave before
                // this line.
                Global.goDealWithEstimate.myEstimate.Close();
            }
        }

    }//end of class RepartManagement

    /// <summary>
    /// A plain IColumnMapping whose values are fixed at construction, except IncludedForReading and
    /// IsSelected, which stay writable.
    /// </summary>
    public class RWColumnMapping : IColumnMapping
    {
        /// <summary>
        /// Settable, unlike most members, so callers can switch reading on or off after the object
        /// is built.
        /// </summary>
        public bool IncludedForReading { get; set; }
        public string DisplayName { get; }

        public string Mnemonic { get; }

        public TypeOfField FieldType { get; }

        public int PositionInExpanded { get; }

        public ColumnCategory Category { get; }

        public bool IsSelected { get; set; }

        /// <summary>
        /// Every argument has a default, so new RWColumnMapping() gives a string-typed Wbs column
        /// with empty names at position 0 that is neither included nor selected. The first
        /// parameter is IncludeForReading but sets IncludedForReading.
        /// </summary>
        public RWColumnMapping(bool IncludeForReading = false, string DisplayName = "", string Mnemonic = "", TypeOfField FieldType = TypeOfField.TypeString, int PositionInExpanded = 0, ColumnCategory Category = ColumnCategory.Wbs, bool IsSelected=false)
        {
            this.IncludedForReading = IncludeForReading;
            this.DisplayName = DisplayName;
            this.Mnemonic = Mnemonic;
            this.FieldType = FieldType;
            this.PositionInExpanded = PositionInExpanded;
            this.Category = Category;
            this.IsSelected = IsSelected;
        }
    }
}
