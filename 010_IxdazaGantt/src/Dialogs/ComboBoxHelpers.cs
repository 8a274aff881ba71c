/*
 * Static helpers that fill combo boxes from enum types, either with enum names spaced out by
 * Enum2String or with descriptions from a '|'-separated resource named Enum_ plus the type name,
 * matched to the enum values by position.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Ixdaza.Gantt.Dialogs.EditControls;
using Ixdaza.Gantt.Properties;
using Ixdaza.Gantt.Dialogs.Controls;

namespace Ixdaza.Gantt.Dialogs
{
    /// <summary>
    /// Helper Methods for Combo Boxes
    /// </summary>
    public sealed class ComboBoxHelpers
    {
        /// <summary>
        /// Selects index 0 after filling, so the enum needs at least one member.
        /// </summary>
        public static void FillCombo(ComboBox c, Type t)
        {
            c.Items.Clear();
            foreach (string s in Enum.GetNames(t))
                c.Items.Add(Enum2String(s));
            c.SelectedIndex = 0;
         }

        /// <summary>
        /// Splits the resource text on '|' and trims each piece, e.g. "Low | High" gives Low and
        /// High; the resource must exist, since GetString returns null for a missing name.
        /// </summary>
        public static string[] EnumToStringArray(System.Type t)
        {
            string sResourceName = "Enum_" + t.Name;
            string sDescriptionsString = Resources.ResourceManager.GetString(sResourceName);
            List<string> DescriptionsList = new List<string>();
            foreach (string sDescription in sDescriptionsString.Split('|'))
            {
                DescriptionsList.Add(sDescription.Trim());
            }
            return DescriptionsList.ToArray();

        }
        
        /// <summary>
        /// Pairs the i-th description with the i-th value from Enum.GetValues, which sorts values
        /// numerically, so the resource must list at least as many descriptions, in that order.
        /// </summary>
        public static void FillComboEx(ComboBox c, System.Type t)
        {
            string[] sToDisplay = ComboBoxHelpers.EnumToStringArray(t);
            // DataSource is cleared before the list is rebuilt so the old binding is dropped; a
            // bound combo refuses Items.Clear.
            c.DataSource = null;
            c.Items.Clear();
            List<ComboPair> dataSource = new List<ComboPair>();
            int count=0;

            foreach (object o in Enum.GetValues(t))
            {
                dataSource.Add(new ComboPair(sToDisplay[count], o) ) ;
                ++count;
            }

            c.DisplayMember = "StringValue";
            c.ValueMember = "Object";
            c.DataSource = dataSource;
            c.SelectedIndex = 0;
        }


        /// <summary>
        /// Same binding for a grid column, which has no selected index to set.
        /// </summary>
        public static void FillComboEx(DataGridViewComboBoxColumn c, System.Type t)
        {
            string[] sToDisplay = ComboBoxHelpers.EnumToStringArray(t);
            c.DataSource = null;
            c.Items.Clear(); ;
            List<ComboPair> dataSource = new List<ComboPair>();
            int count = 0;

            foreach (object o in Enum.GetValues(t))
            {
                dataSource.Add(new ComboPair(sToDisplay[count], o));
                ++count;
            }

            c.DisplayMember = "StringValue";
            c.ValueMember = "Object";
            c.DataSource = dataSource;
        }

        /// <summary>
        /// Each item's image index is its position, so the image list must follow the enum value
        /// order just as the descriptions do.
        /// </summary>
        public static void FillImageComboEx(ImageComboBox c, System.Type t, ImageList iml)
        {
            c.ImageList = iml;

            string sResourceName = "Enum_" + t.Name;
            string[] sDescriptions = Resources.ResourceManager.GetString(sResourceName).Split('|');
            c.Items.Clear();
            int count = 0;
            foreach (object o in Enum.GetValues(t))
            {
                c.Items.Add(new ImageComboBoxItem(sDescriptions[count],count));
                ++count;
            }
            c.SelectedIndex = 0; 
        }

        /// <summary>
        /// Puts a space before each uppercase letter after the first character, and before a digit
        /// while bLastWasNumber is false, which keeps digit runs together: FinishToStart12 becomes
        /// Finish To Start 12.
        /// </summary>
        public static string Enum2String(string enumString)
        {
            StringBuilder sb = new StringBuilder();
            bool bFirst = true;
            bool bLastWasNumber = false;

            foreach (char c in enumString)
            {
                if (!bFirst)
                {
                    if (Char.IsUpper(c))
                        sb.Append(' ');
                    else if (Char.IsNumber(c))
                    {
                        if (!bLastWasNumber)
                            sb.Append(' ');
                        bLastWasNumber = true;
                    }
                    else
                        bLastWasNumber = false;
                }
                sb.Append(c);
                bFirst = false;
            }
            return sb.ToString();
        }

        /// <summary>
        /// Removes every space, turning Finish To Start 12 back into FinishToStart12.
        /// </summary>
        public static string String2Enum(string S)
        {
            return S.Replace(" ", "");
        }
    }
}
