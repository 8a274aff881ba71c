using System;
using System.Globalization;

namespace LorsaTro.Ui.Planner
{
    public class ConversionFunctions
    {
        string DecimalSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;

        /// <summary>
        /// Conversion between a user input string representing a number, in a situation where the computer language is constrained to US format
        /// </summary>
        /// <param name="Data">user input, always supposed in the local language set in the computer.</param>
        /// <returns>converted value to double, according to the computer language constraint.</returns>
        public double USStringToDouble(string Data)
        {
            // Trim applies only to ReturnData, but the replacements below start again from
            // untrimmed Data, so a value holding a dot or comma keeps its spaces.
            string ReturnData = Data.Trim();
         
            if (Data.Contains("."))
            {
                ReturnData = Data.Replace(".", DecimalSeparator);
            }
            // This runs after the dot check and works on Data again, so when both characters
            // appear only commas get replaced and the dot from the step above is lost.
            if (Data.Contains(","))
            {
                ReturnData = Data.Replace(",", DecimalSeparator);
            }
          
            return Convert.ToDouble(ReturnData);
        }

        /// <summary>
        /// Always replaces the "," character by a dot.
        /// Usefull when storing data in string arrays sent to the back-end. 
        /// </summary>
        /// <param name="Data">a string representing a number at input.</param>
        public string AlwaysADot(string Data)
        {
            if (Data.Contains(","))
            {
                Data = Data.Replace(",", ".");
            }

            return Data;

        }
    }
}
