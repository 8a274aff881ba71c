/*
 * Command-line program that opens an estimate file through the QDV interface and writes all of its
 * overhead sheets to a workbook file. Main first parses KEY:value arguments into static fields,
 * then runs initialize, open, extract and close in that order. Each failing step ends the run with
 * its own exit code. The steps share the interface and estimate objects through static fields, so
 * each step relies on the one before it having set them.
 */
using System;
using System.Runtime.CompilerServices;
using InterfaceQDV;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace QDVExtractData
{
    [StandardModule]
    internal sealed class ExtractData
    {
        private static InterfaceQDV.InterfaceQDV.QDVInterface.GlobalVariable[] GlobalVariables;
        private static InterfaceQDV.InterfaceQDV.QDVInterface MyQDVInterface = null;
        private static InterfaceQDV.InterfaceQDV.QDVInterface.Estimate MyEstimate = null;
        /// <summary>
        /// Given a value here and not read or changed by any method shown.
        /// </summary>
        private static int UniqueNumberInSession = 0;
        /// <summary>
        /// Only assigned here, so GetEstimateObject always takes the branch that passes true as the
        /// last argument of GetEstimate.
        /// </summary>
        private static bool CanWrite = false;
        private static string PathToFile = "";
        /// <summary>
        /// Stays 0 unless a VERSION: argument is given, and is passed to
        /// GetOverheadSheetInformation.
        /// </summary>
        private static int CurrentVersion = 0;
        private static string FullPathToOverhead = "";
        [MethodImpl(MethodImplOptions.NoInlining | MethodImplOptions.NoOptimization)]
        [STAThread]
        public static void Main()
        {
            // Must run first, because the checks below read PathToFile and FullPathToOverhead,
            // which it fills.
            SplitCommandLine();
            // Exit codes in order: 4 for no source, 5 for no output path, 1 for init, 2 for open
            // and 3 for extract.
            if (Operators.CompareString(PathToFile, "", false) == 0)
            {
                Console.WriteLine("Missing SOURCEFILE:");
                Environment.ExitCode = 4;
                ProjectData.EndApp();
            }
            else if (Operators.CompareString(FullPathToOverhead, "", false) == 0)
            {
                Console.WriteLine("Missing EXTRACTOVERHEADTO:");
                Environment.ExitCode = 5;
                ProjectData.EndApp();
            }
            else if (!InitializeComponent())
            {
                Environment.ExitCode = 1;
                ProjectData.EndApp();
            }
            else if (!GetEstimateObject())
            {
                Environment.ExitCode = 2;
                ProjectData.EndApp();
            }
            else if (!ExtractOverheadWorkbook())
            {
                Environment.ExitCode = 3;
                ProjectData.EndApp();
            }
            else if (!ReleaseEstimateObject())
            {
                // A failed close still yields exit code 0, the same as the success branch;
                // ReleaseEstimateObject has already printed its message.
                Environment.ExitCode = 0;
                ProjectData.EndApp();
            }
            else
            {
                Environment.ExitCode = 0;
                ProjectData.EndApp();
            }
        }

        /// <summary>
        /// Splits the raw command line on spaces outside double quotes, then reads KEY:value
        /// tokens; Main ignores the return value, which is always true.
        /// </summary>
        private static object SplitCommandLine()
        {
            // The appended space makes the space branch also store the last token; for example,
            // SOURCEFILE:"my file.qdv" VERSION:2 yields two tokens.
            string Text = (Interaction.Command() + " ");
            // Fixed room for 101 tokens; a further token would index past the array.
            string[] Param = new string[101];
            // Strings.Mid is 1-based, so both the scan position and the token start begin at 1.
            int Start = 1;
            int PreviousCount = 0;
            bool IsQuote = false;
            int textLength = Strings.Len(Text);
            int i = 1;
            while (i <= textLength)
            {
                if (Operators.CompareString(Strings.Mid(Text, i, 1), "\"", false) == 0)
                {
                    if (!IsQuote)
                    {
                        IsQuote = true;
                    }
                    else
                    {
                        IsQuote = false;
                    }
                }
                else if (Operators.CompareString(Strings.Mid(Text, i, 1), " ", false) == 0 & !IsQuote)
                {
                    // Consecutive spaces store empty tokens, which the Trim check below skips.
                    Param[PreviousCount] = Strings.Mid(Text, Start, i - Start);
                    PreviousCount++;
                    Start = i + 1;
                }
                checked { ++i; }
            }
            int lastParamIndex = PreviousCount - 1;
            int j = 0;
            while (j <= lastParamIndex)
            {
                if (Operators.CompareString(Param[j].Trim(), "", false) != 0)
                {
                    // Only the first colon separates the key, so a value may itself contain
                    // colons.
                    int pos = Strings.InStr(Param[j].Trim(), ":", CompareMethod.Binary);
                    if (pos != 0)
                    {
                        // Keys are upper-cased, so sourcefile: and SOURCEFILE: match alike.
                        string command = Strings.Left(Param[j].Trim(), pos - 1).Trim().ToUpper();
                        if (Operators.CompareString(command, "SOURCEFILE", false) == 0)
                        {
                            // Starting at key length plus 2 skips the key and its colon; for
                            // SOURCEFILE:x.qdv, 10 + 2 = 12 gives "x.qdv".
                            PathToFile = Strings.Mid(Param[j].Trim(), Strings.Len("SOURCEFILE") + 2).Trim();
                            // Quotes become spaces and are trimmed off, so only outer quotes
                            // vanish without trace.
                            PathToFile = PathToFile.Replace("\"", " ").Trim();
                        }
                        else if (Operators.CompareString(command, "VERSION", false) == 0)
                        {
                            // A value that is not numeric makes Conversions.ToInteger throw.
                            CurrentVersion = Conversions.ToInteger(Strings.Mid(Param[j].Trim(), Strings.Len("VERSION") + 2).Trim());
                        }
                        else if (Operators.CompareString(command, "EXTRACTOVERHEADTO", false) == 0)
                        {
                            FullPathToOverhead = Strings.Mid(Param[j].Trim(), Strings.Len("EXTRACTOVERHEADTO") + 2).Trim();
                            FullPathToOverhead = FullPathToOverhead.Replace("\"", " ").Trim();
                        }
                    }
                }
                checked { ++j; }
            }
            return true;
        }

        /// <summary>
        /// Creates a fresh interface object, initializes it only if it reports IsInitialized as 0,
        /// then checks the flag again to see whether initialization worked.
        /// </summary>
        private static bool InitializeComponent()
        {
            MyEstimate = null;
            MyQDVInterface = new InterfaceQDV.InterfaceQDV.QDVInterface();
            if (MyQDVInterface.IsInitialized == 0)
            {
                MyQDVInterface.Initialize(false, "YOUR-LICENSE-KEY");
            }
            bool Result;
            if (MyQDVInterface.IsInitialized == 0)
            {
                Console.WriteLine("Cannot initialize interface! Please Make sure component is properly installed.");
                Result = false;
            }
            else
            {
                Result = true;
            }
            return Result;
        }

        /// <summary>
        /// Opens the estimate at PathToFile into MyEstimate; a non-empty Errors string counts as
        /// failure.
        /// </summary>
        private static bool GetEstimateObject()
        {
            bool Result;
            if (Information.IsNothing(MyQDVInterface))
            {
                Console.WriteLine("Should initialize component first!");
                Result = false;
            }
            else if (MyQDVInterface.IsInitialized == 0)
            {
                Console.WriteLine("Should initialize component first!");
                Result = false;
            }
            else if (!Information.IsNothing(MyEstimate))
            {
                Console.WriteLine("Estimate is already opened!");
                Result = false;
            }
            else
            {
                string Errors = "";
                try
                {
                    if (CanWrite)
                    {
                        MyEstimate = MyQDVInterface.GetEstimate(PathToFile, ref Errors, false);
                    }
                    else
                    {
                        MyEstimate = MyQDVInterface.GetEstimate(PathToFile, ref Errors, true);
                    }
                    if (Operators.CompareString(Errors, "", false) != 0)
                    {
                        // Reset on failure so MyEstimate holds an estimate only when the open
                        // reported no errors.
                        MyEstimate = null;
                        Console.WriteLine(Errors);
                        Result = false;
                    }
                    else
                    {
                        Result = true;
                    }
                }
                catch (Exception ex)
                {
                    // Keeps the Visual Basic Err object in step with the caught exception, then
                    // clears it.
                    ProjectData.SetProjectError(ex);
                    Exception errors = ex;
                    MyEstimate = null;
                    Console.WriteLine(errors.Message);
                    Result = false;
                    ProjectData.ClearProjectError();
                }
            }
            return Result;
        }

        /// <summary>
        /// Needs the estimate opened by GetEstimateObject; CloseEstimate returns a message, empty
        /// on success.
        /// </summary>
        private static bool ReleaseEstimateObject()
        {
            bool Result;
            string retVal = MyEstimate.CloseEstimate();
            if (Operators.CompareString(retVal, "", false) != 0)
            {
                Console.WriteLine(retVal);
                // MyEstimate is kept when close reports an error.
                Result = false;
            }
            else
            {
                MyEstimate = null;
                Result = true;
            }
            return Result;
        }

        /// <summary>
        /// Queries the overhead sheets for CurrentVersion, marks each one to be kept and writes
        /// them in OpenXML format to FullPathToOverhead.
        /// </summary>
        private static bool ExtractOverheadWorkbook()
        {
            bool Result;
            string Errors = "";
            // SheetInfo is read straight from the returned object, and Errors is checked after
            // this call.
            InterfaceQDV.InterfaceQDV.QDVInterface.SheetInOverhead[] OutOverheadSheetInformation = MyEstimate.GetOverheadSheetInformation(ref Errors, CurrentVersion).SheetInfo;
            if (Operators.CompareString(Errors, "", false) != 0)
            {
                Console.WriteLine(Errors);
                Result = false;
            }
            else
            {
                // Every sheet is flagged to be kept, so the output workbook contains all overhead
                // sheets. An empty sheet array gives lastSheetIndex = -1 and the loop does not run.
                int lastSheetIndex = checked(OutOverheadSheetInformation.Length - 1);
                for (int i = 0; i <= lastSheetIndex; i = checked(i + 1))
                {
                    OutOverheadSheetInformation[i].MustKeepSheet = true;
                }
                InterfaceQDV.InterfaceQDV.QDVInterface.OverheadSheetInformation OverheadInformation = new InterfaceQDV.InterfaceQDV.QDVInterface.OverheadSheetInformation();
                OverheadInformation.SheetInfo = OutOverheadSheetInformation;
                // Only the sheet array from the earlier query is carried over into a new
                // information object.
                Errors = MyEstimate.ExtractOverhead(FullPathToOverhead, InterfaceQDV.InterfaceQDV.QDVInterface.XLFormat.OpenXML, 0, OverheadInformation);
                // ExtractOverhead reports failure through its returned string rather than an
                // exception.
                if (Operators.CompareString(Errors, "", false) != 0)
                {
                    Console.WriteLine(Errors);
                    Result = false;
                }
                else
                {
                    Result = true;
                }
            }
            return Result;
        }
    }
}
