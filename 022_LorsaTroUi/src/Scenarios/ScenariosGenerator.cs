/*
 * Produces report documents for a list of scenarios of one estimate. A dialog collects the user's
 * choice, then each scenario is applied to a WBS field, the estimate is recomputed, and each
 * chosen report is rendered to PDF or XLSX. All output goes into one timestamped folder.
 * ShowCreateScenariosDocumentsForm opens the dialog, passing this instance, and runs
 * ProcessScenarios only if a work order was set through ObjectToProcess while the dialog was open.
 * ProcessScenarios drives a progress window and sends each report, by its extension, to
 * CreatePFLreport or CreateMRTorEXCELreport. The shared estimate is changed in place, so per
 * scenario the order apply, compute, then build reports must hold.
 */
namespace LorsaTro.Ui.Scenarios
{
    using Ixdaza.UserApi;
    using SpreadsheetGear;
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using System.Xml.Serialization;

    /// <summary>
    /// One instance can serve several runs: the constructor data stays fixed, while the per-run
    /// work order is cleared before each dialog and the report builder is kept between runs.
    /// </summary>
    public class ScenariosGenerator
    {

        //Private variables required
        Dictionary<string, QDAPI.clScenarios.ScenarioInfo> _scenariosInfo;
        /// <summary>
        /// Only handed to the dialog; nothing else in this class reads it.
        /// </summary>
        Dictionary<string, string> _targetFieldsForScenarios;
        /// <summary>
        /// Joined to the settings file name by plain concatenation with no separator added, so it
        /// needs a trailing separator for the file to land inside that folder.
        /// </summary>
        string _profilePath;
        /// <summary>
        /// Work order of the current run; null means there is nothing to process.
        /// </summary>
        ScenariosToProcess _ObjectToProcess;
        /// <summary>
        /// Refreshed on every dialog opening; when true, CreateMRTorEXCELreport refuses every .MRT,
        /// .XLSX and .XLSM report.
        /// </summary>
        bool _notAnUltimateVersion;
        /// <summary>
        /// Scenario application, recomputation and every report read or change this same estimate
        /// object, so a report always reflects the last scenario applied.
        /// </summary>
        QDAPI.Estimate _estimate;
        /// <summary>
        /// Created on the first MRT or Excel report and reused for all later reports and runs of
        /// this instance.
        /// </summary>
        BIGenerator biGenerator;

        /// <summary>
        /// Write-only: this is how the dialog, which gets this instance, hands back the work order.
        /// </summary>
        internal ScenariosToProcess ObjectToProcess
        {
            set { _ObjectToProcess = value; }
        }

        //The constructor
        public ScenariosGenerator(Dictionary<string, QDAPI.clScenarios.ScenarioInfo> scenariosInfo, Dictionary<string, string> targetFieldsForScenarios, string profilePath, QDAPI.Estimate estimate)
        {
            // Only references are stored; the dictionaries and estimate are shared with the
            // caller, not copied, and nothing is checked here.
            _scenariosInfo = scenariosInfo;
            _targetFieldsForScenarios = targetFieldsForScenarios;
            _profilePath = profilePath;
            _estimate = estimate;
        }

        /// <summary>
        /// ShowDialog blocks until the dialog closes, so processing always starts after the dialog
        /// is gone.
        /// </summary>
        public void ShowCreateScenariosDocumentsForm(bool notAnUltimateVersion)
        {
            _notAnUltimateVersion = notAnUltimateVersion;
            CreateScenariosDocumentsForm f;
            f = new CreateScenariosDocumentsForm(_scenariosInfo, _targetFieldsForScenarios, this, _notAnUltimateVersion);
            // Cleared first so a work order left over from an earlier run is not processed again
            // when the user closes the dialog without choosing.
            _ObjectToProcess = null;
            f.ShowDialog();

            // The success flag returned by ProcessScenarios is not used; its outcome is reported
            // in the progress window.
            if (_ObjectToProcess != null)
            { ProcessScenarios(); }
        }

        /// <summary>
        /// XmlSerializer writes and reads only public fields and needs a parameterless constructor,
        /// so new settings must be public fields to be kept in the XML file.
        /// </summary>
        [Serializable()]
        public class ScenariosSettings
        {
            public string targetFolder;
            public string targetField;
            /// <summary>
            /// Initialized here so a file that lacks these elements still loads with empty lists
            /// rather than null.
            /// </summary>
            public List<string> Reports = new List<string>();
            public List<string> SelectedReports = new List<string>();
            public List<string> SelectedScenarios = new List<string>();
            public string lastTypeAdded;
            /// <summary>
            /// Only used for .PFL reports saved as XLSX; values other than 1 or 2 are treated like
            /// 0.
            /// </summary>
            public int typeOfQDVReport = 0; //0=As defined in the Excel or SGR report, 1=Estimate report, 2=Resource report
        }

        /// <summary>
        /// Snapshot of one run; Scenarios are processed in list order, and the special entry
        /// "[CURRENT_QUANTITIES]" keeps the estimate's quantities as they are.
        /// </summary>
        internal class ScenariosToProcess
        {
            public string targetFolder;
            public string targetField;
            /// <summary>
            /// Only the exact text "XLSX" gives workbook output; any other value, including null or
            /// lower case, gives PDF.
            /// </summary>
            public string outputFormat;
            public int typeOfQDVReport;
            public List<string> Reports = new List<string>();
            public List<string> Scenarios = new List<string>();
        }

        /// <summary>
        /// With toFile null the default profile file is written silently; with an explicit file a
        /// failure is shown to the user. On any failure the target file is deleted so no
        /// half-written XML remains.
        /// </summary>
        public void SaveSettings(ScenariosSettings settings, string toFile = null)
        {
            string targetFile = toFile;
            if (targetFile == null)
            { targetFile = _profilePath + "QDVGeneratorForScenarios.xml"; }
            StreamWriter myWriter = null;
            bool mustBreak = false;
            try
            {
                // The StreamWriter constructor overwrites an existing file, so each save fully
                // replaces the previous settings.
                myWriter = new StreamWriter(targetFile);
                XmlSerializer mySerializer = new XmlSerializer(settings.GetType());
                mySerializer.Serialize(myWriter, settings);
            }
            catch (Exception ex)
            {
                if (toFile != null)
                {
                    MessageBox.Show(string.Format(LorsaTro.Ui.Properties.Resources.CannotRecordSettings, "\r\n", ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    mustBreak = true;
                }
                else
                { mustBreak = true; }
            }
            finally
            { try { myWriter.Close(); } catch { } }
            // Deletion comes after the finally block so the writer has already released the file.
            if (mustBreak)
            { try { File.Delete(targetFile); } catch { } }
        }

        /// <summary>
        /// Returns null for a missing, unreadable or malformed file rather than defaults, so
        /// callers must handle null. Errors are shown only when an explicit file was asked for; the
        /// default file fails silently.
        /// </summary>
        public ScenariosSettings LoadSettings(string fromFile = null)
        {
            ScenariosSettings settings = new ScenariosSettings();
            string targetFile = fromFile;
            if (targetFile == null)
            { targetFile = _profilePath + "QDVGeneratorForScenarios.xml"; }
            if (File.Exists(targetFile))
            {
                try
                {
                    StreamReader myReader = new StreamReader(targetFile);
                    XmlSerializer mySerializer = new XmlSerializer(settings.GetType());
                    try
                    {
                        // The return happens inside the try, yet the finally below still closes
                        // the reader.
                        settings = (ScenariosSettings)mySerializer.Deserialize(myReader);
                        return settings;
                    }
                    catch (Exception ex)
                    {
                        if (fromFile != null)
                        {
                            MessageBox.Show(string.Format(LorsaTro.Ui.Properties.Resources.CannotLoadSettings, "\r\n", ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        }
                        return null;
                    }
                    finally
                    { myReader.Close(); }
                }
                catch (Exception ex)
                {
                    if (fromFile != null)
                    {
                        MessageBox.Show(string.Format(LorsaTro.Ui.Properties.Resources.CannotLoadSettings, "\r\n", ex.Message), "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                    return null;
                }
            }
            else
            { return null; }
        }

        // Private functions
        private void wait(int milliseconds)
        {
            var timer1 = new System.Windows.Forms.Timer();
            if (milliseconds == 0 || milliseconds < 0) return;
            timer1.Interval = milliseconds;
            timer1.Enabled = true;
            timer1.Start();
            // Attaching the handler after Start is enough, since Tick can only run inside the
            // DoEvents calls below.
            timer1.Tick += (s, e) =>
            {
                timer1.Enabled = false;
                timer1.Stop();
            };
            while (timer1.Enabled)
            {
                System.Windows.Forms.Application.DoEvents();
            }
        }

        /// <summary>
        /// Selecting the new last item scrolls the list to it; DoEvents repaints the window at
        /// once, because the caller keeps the UI thread busy.
        /// </summary>
        private void AddToLog(string data, CreateDocumentsProgressBarsForm progressWindow)
        {
            progressWindow.listBoxLog.Items.Add(data);
            progressWindow.listBoxLog.SelectedIndex = (progressWindow.listBoxLog.Items.Count - 1);
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// Returns false when the target folder or a report file is unusable, or when an exception
        /// escapes. It returns true once the scenario loop ends, even after a failure or a cancel.
        /// Every exit path first shows the progress window modally, so the user can read the log.
        /// </summary>
        private bool ProcessScenarios()
        {
            CreateDocumentsProgressBarsForm progressWindow = new CreateDocumentsProgressBarsForm();
            progressWindow.TopMost = false;
            progressWindow.progressBarMajor.Minimum = 0;
            // The major bar takes one step per scenario. The minor bar takes one step for
            // applying, one for computing and one per report: with 3 reports its maximum is 5.
            progressWindow.progressBarMajor.Maximum = _ObjectToProcess.Scenarios.Count;
            progressWindow.progressBarMajor.Value = 0;
            progressWindow.progressBarMinor.Minimum = 0;
            progressWindow.progressBarMinor.Maximum = _ObjectToProcess.Reports.Count + 2;
            progressWindow.progressBarMinor.Value = 0;
            progressWindow.labelScenario.Text = LorsaTro.Ui.Properties.Resources.Initialization;
            progressWindow.Show();
            System.Windows.Forms.Application.DoEvents();

            // A null, empty or nonexistent folder is rejected before any scenario is touched.
            if (_ObjectToProcess.targetFolder != null && _ObjectToProcess.targetFolder != "" && Directory.Exists(_ObjectToProcess.targetFolder))
            {
                try
                {
                    // Later paths are built by plain concatenation, so the trailing backslash is
                    // required.
                    if (!_ObjectToProcess.targetFolder.EndsWith("\\")) { _ObjectToProcess.targetFolder = _ObjectToProcess.targetFolder + "\\"; }
                    StreamWriter fs = null;
                    try
                    {
                        // A probe file is written to prove the folder is writable. The finally
                        // block closes and deletes it whether or not the write worked.
                        fs = new StreamWriter(_ObjectToProcess.targetFolder + "testwrite.test");
                        fs.WriteLine("A");
                    }
                    catch
                    {
                        AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotWriteToTargetDirectory, _ObjectToProcess.targetFolder), progressWindow);
                        MakeProgressBarsModal(progressWindow);
                        // This return runs from inside the catch; the finally below still cleans
                        // up the probe file.
                        return false;
                    }
                    finally
                    {
                        if (fs != null) { fs.Close(); }
                        try { if(File.Exists(_ObjectToProcess.targetFolder + "testwrite.test")) { File.Delete(_ObjectToProcess.targetFolder + "testwrite.test"); } }
                        catch { }
                    }
                }
                catch (Exception ex)
                {
                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotAccessTargetFolder, _ObjectToProcess.targetFolder, ex.Message), progressWindow);
                    MakeProgressBarsModal(progressWindow);
                    return false;
                }
            }
            else
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.TargetFolderIsNotValid, _ObjectToProcess.targetFolder), progressWindow);
                MakeProgressBarsModal(progressWindow);
                return false;
            }

            // All report files are checked before the first scenario changes the estimate, so a
            // missing report stops the run with the estimate untouched.
            foreach (string theReportFilePath in _ObjectToProcess.Reports)
            {
                if(!ReportDoExist(theReportFilePath, progressWindow))
                {
                    MakeProgressBarsModal(progressWindow);
                    return false;
                }
            }

            bool scenarioFailed;
            scenarioFailed = false;
            try
            {
                // Computed once so all scenarios of a run share one folder. Dots, not colons,
                // separate the time parts, as a colon is not allowed in a Windows folder name. The
                // folder is created only when a scenario reaches the report stage.
                DateTime dts = DateTime.Now;
                string scts = String.Format("{0:dd-MM-yyyy HH.mm.ss}", dts);
                string outputFolder = _ObjectToProcess.targetFolder + "QDV_Reporting_" + scts + "\\";
                foreach (string aScenario in _ObjectToProcess.Scenarios)
                {
                    progressWindow.progressBarMinor.Value = 0;
                    progressWindow.labelScenario.Text = string.Format(LorsaTro.Ui.Properties.Resources.ProcessingScenario, aScenario);
                    // Cancel is checked between steps; a break leaves the current scenario partly
                    // done and skips the rest.
                    if (progressWindow.mustCancel) { break; }

                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ApplyingtheScenario, aScenario), progressWindow);
                    wait(1000);
                    Ixdaza.CommonApi.ScenarioApplyToQuantityResult result = Ixdaza.CommonApi.ScenarioApplyToQuantityResult.NoScenarioAvailable;
                    // The current quantities need no scenario call; the step is counted and
                    // treated as OK.
                    if (aScenario == "[CURRENT_QUANTITIES]")
                    {
                        progressWindow.progressBarMinor.Value++;
                        Application.DoEvents();
                        wait(1000);
                        Application.DoEvents();
                        result = Ixdaza.CommonApi.ScenarioApplyToQuantityResult.OK;
                    }
                    else
                    {
                        QDAPI.clScenarios aScanarios = _estimate.Scenarios;
                        List<string> errorMessages = new List<string>();
                        // The scenario's values go into the WBS field chosen for the run; only the
                        // returned result decides what happens next.
                        result = aScanarios.ApplyScenarioToWbsField(aScenario, false, ref errorMessages,_ObjectToProcess.targetField);
                        progressWindow.progressBarMinor.Value++;
                        Application.DoEvents();
                        wait(1000);
                        Application.DoEvents();
                    }
                    if (progressWindow.mustCancel) { break; }
                    // Any result other than OK marks the scenario failed. A value not listed falls
                    // to default and fails without a log line.
                    switch (result)
                    {
                        case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.OK:
                            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ScenarioAppliedSuccessfully, aScenario), progressWindow);
                            break;
                        case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.NoScenarioAvailable:
                            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ScenarioNotAvailable, aScenario), progressWindow);
                            scenarioFailed = true;
                            break;
                        case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.ScenarioNotFound:
                            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ScenarioNotFound, aScenario), progressWindow);
                            scenarioFailed = true;
                            break;
                        case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.SomeFiguresWrong:
                            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.SomefiguresWrong, aScenario), progressWindow);
                            scenarioFailed = true;
                            break;
                        case Ixdaza.CommonApi.ScenarioApplyToQuantityResult.Canceled:
                            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotApplyScenario, aScenario), progressWindow);
                            scenarioFailed = true;
                            break;
                        default:
                            scenarioFailed = true;
                            break;
                    }
                    if (progressWindow.mustCancel) { break; }
                    if (!scenarioFailed)
                    {
                        AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ComputingWithScenario, aScenario), progressWindow);
                        wait(1000);
                        List<string> errorMessages = null;
                        // ComputeAll returns 0 on success; any other value fails the scenario.
                        int res = _estimate._InterfaceFrmEstimate.ComputeAll(false, false, false, ref errorMessages);
                        progressWindow.progressBarMinor.Value++;
                        Application.DoEvents();
                        wait(1000);
                        if (res == 0)
                        { AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ComputedSuccessflly, aScenario), progressWindow); }
                        else
                        {
                            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.NotAbleToCompute, aScenario), progressWindow);
                            scenarioFailed = true;
                        }
                    }
                    if (progressWindow.mustCancel) { break; }

                    if (!scenarioFailed)
                    {
                        // A folder that cannot be created ends the whole run, not just this
                        // scenario.
                        if (!CreateDirectoryIfDoentExist(outputFolder, progressWindow))
                        {
                            scenarioFailed = true;
                            break;
                        }
                        else
                        {
                            foreach (string theReportFilePath in _ObjectToProcess.Reports)
                            {
                                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.BuildingReportsForScenario, aScenario, Path.GetFileName(theReportFilePath)), progressWindow);

                                // Build the PDF or XLSX report file
                                bool toPDF = true;
                                if(_ObjectToProcess.outputFormat == "XLSX")
                                { toPDF = false; }
                                // Matching is on the upper-cased, trimmed extension. An extension
                                // with no case here produces nothing, is not counted as a failure,
                                // and still advances the minor bar.
                                switch (Path.GetExtension(theReportFilePath).ToUpper().Trim())
                                {

                                    case ".PFL":
                                        if (!CreatePFLreport(theReportFilePath, toPDF, outputFolder, aScenario, progressWindow, _ObjectToProcess.typeOfQDVReport))
                                        { scenarioFailed = true; }
                                        break;

                                    case ".MRT":
                                        if (!CreateMRTorEXCELreport(theReportFilePath, toPDF, outputFolder, aScenario, false, progressWindow))
                                        { scenarioFailed = true; }
                                        break;

                                    case ".XLSX":
                                        if (!CreateMRTorEXCELreport(theReportFilePath, toPDF, outputFolder, aScenario, true, progressWindow))
                                        { scenarioFailed = true; }
                                        break;

                                    case ".XLSM":
                                        if (!CreateMRTorEXCELreport(theReportFilePath, toPDF, outputFolder, aScenario, true, progressWindow))
                                        { scenarioFailed = true; }
                                        break;
                                }
                                // The first failing report skips the remaining reports of this
                                // scenario; the check below then ends the run.
                                if (scenarioFailed) { break; }
                                progressWindow.progressBarMinor.Value++;
                                Application.DoEvents();

                            }
                        }
                    }
                    // A single failed scenario stops the run, so later scenarios are never
                    // applied.
                    if (scenarioFailed || progressWindow.mustCancel) { break; }
                    // The guard keeps Value within Maximum; a ProgressBar throws
                    // ArgumentOutOfRangeException for a value above it.
                    if (progressWindow.progressBarMajor.Value < progressWindow.progressBarMajor.Maximum)
                    { progressWindow.progressBarMajor.Value++; }
                    Application.DoEvents();
                }
                if (progressWindow.mustCancel)
                { AddToLog(LorsaTro.Ui.Properties.Resources.CancelledByUser, progressWindow); }
                else
                {
                    if (!scenarioFailed)
                    {
                        AddToLog(LorsaTro.Ui.Properties.Resources.OperationFinishedSuccessfully, progressWindow);
                        AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ReportsAreAvailable, outputFolder), progressWindow);

                        if (MessageBox.Show(string.Format(LorsaTro.Ui.Properties.Resources.CreationSuccessfull, "\r\n"), LorsaTro.Ui.Properties.Resources.OpenOutputFolder, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
                        {
                            System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo { FileName = "explorer.exe", Arguments = outputFolder });
                        }
                    }
                    else
                    {
                        AddToLog(LorsaTro.Ui.Properties.Resources.TerminatedWithErrors, progressWindow);
                        if (MessageBox.Show(string.Format(LorsaTro.Ui.Properties.Resources.SomeErrorsReportedOpenLogFile, "\r\n"), LorsaTro.Ui.Properties.Resources.ErrorOpenLogFile, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) == System.Windows.Forms.DialogResult.Yes)
                        {
                            // GetTempFileName creates an empty temp file and returns its name;
                            // appending ".txt" gives a new name whose extension selects the text
                            // viewer.
                            string theFile = Path.GetTempFileName() + ".txt";
                            StreamWriter sw = new StreamWriter(theFile);
                            foreach (string line in progressWindow.listBoxLog.Items)
                            { sw.WriteLine(line); }
                            sw.Close();
                            // Hands the log copy to Process.Start so the user can read the full
                            // log outside the progress window.
                            System.Diagnostics.Process.Start(theFile);
                        }
                    }
                }
                MakeProgressBarsModal(progressWindow);
                // Also reached after a cancel or a failed scenario; those outcomes are shown only
                // in the log and message boxes.
                return true;
            }
            catch (Exception ex)
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ErrorWhileCreatingDocuments, ex.Message), progressWindow);
                MakeProgressBarsModal(progressWindow);
            }
            return false;
        }

        /// <summary>
        /// ShowDialog cannot be called on a form that is already visible (it throws
        /// InvalidOperationException), so the modeless window is hidden first and reopened modally.
        /// The Cancel button becomes Close, and the call blocks until the user closes the window.
        /// </summary>
        private void MakeProgressBarsModal(CreateDocumentsProgressBarsForm progressWindow)
        {
            if (progressWindow != null)
            {
                progressWindow.Visible = false;
                progressWindow.buttonCancel.Text = LorsaTro.Ui.Properties.Resources.Close;
                progressWindow.buttonCancel.Enabled = true;

                progressWindow.ShowDialog();
            }
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// Returns true when the folder already exists or was just created; only the creation
        /// attempt is logged.
        /// </summary>
        private bool CreateDirectoryIfDoentExist(string outputFolder, CreateDocumentsProgressBarsForm progressWindow)
        {
            if (!Directory.Exists(outputFolder))
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CreatingOutputFolder, outputFolder), progressWindow);
                try
                {
                    Directory.CreateDirectory(outputFolder);
                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.OutputFolderCreated, outputFolder), progressWindow);
                    return true;
                }
                catch (Exception ex)
                {
                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotCreateOutputFolder, outputFolder, ex.Message), progressWindow);
                    return false;
                }
            }
            else
            { return true; }
        }

        /// <summary>
        /// Returns false and logs for a missing file or an exception; callers stop on false.
        /// </summary>
        private bool ReportDoExist(string fullPathTofile, CreateDocumentsProgressBarsForm progressWindow)
        {
            try
            {
                if (!File.Exists(fullPathTofile))
                {
                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotFindReport, fullPathTofile), progressWindow);
                    return false;
                }
            }
            catch (Exception ex)
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ReportCannotBeAccessed, fullPathTofile, ex.Message), progressWindow);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Each character that is not allowed in a file name becomes an underscore: a scenario
        /// "Phase 1/2" becomes "Phase 1_2", while "[CURRENT_QUANTITIES]" stays as it is.
        /// </summary>
        private string MakeValidFileName(string filename)
        {
            string invalid = new string(Path.GetInvalidFileNameChars());
            string myFileName = filename;
            foreach (char c in invalid)
            {
                myFileName = myFileName.Replace(c, '_');
            }
            return myFileName;
        }

        /// <summary>
        /// The workbook branch uses typeOfQDVReport to choose the export type; the PDF branch takes
        /// the PDF bytes directly. The chosen output is then saved under a unique name in
        /// outputFolder.
        /// </summary>
        private bool CreatePFLreport(string fullPathTofile, bool toPDF, string outputFolder, string scenarioID, CreateDocumentsProgressBarsForm progressWindow, int typeOfQDVReport)
        {
            if(!ReportDoExist(fullPathTofile, progressWindow)) { return false; }
            IWorkbook pflWorkbook = null;
            byte[] pfl = null;
            if (!toPDF)
            {
                try
                {
                    QDAPI.IExportType theType;
                    switch (typeOfQDVReport)
                    {
                        case 0:
                            theType = QDAPI.IExportType.LorsaTroReport;
                            break;
                        case 1:
                            theType = QDAPI.IExportType.EstimateReport;
                            break;
                        case 2:
                            theType = QDAPI.IExportType.ResourceReport;
                            break;
                        default:
                            theType = QDAPI.IExportType.LorsaTroReport;
                            break;
                    }
                    // The report is built from the estimate in its current, scenario-applied
                    // state; a null workbook counts as failure.
                    pflWorkbook = _estimate._InterfaceFrmEstimate.GetReport(QDAPI.Estimate.MyAPI, _estimate, "", fullPathTofile, null, theType);
                    if (pflWorkbook == null)
                    {
                        AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ErrorCreatingXLSX, fullPathTofile), progressWindow);
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ErrorCreatingFromXLSX, fullPathTofile, ex.Message), progressWindow);
                    return false;
                }
            }
            else
            {
                try
                {
                    // Null or empty bytes count as failure, so an empty PDF file is never written.
                    pfl = _estimate._InterfaceFrmEstimate.GetPDFFromReport(QDAPI.Estimate.MyAPI, _estimate, "", fullPathTofile, null);
                    if (pfl == null || pfl.Length == 0)
                    {
                        AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ErrorCreatingFromPDF, fullPathTofile), progressWindow);
                        return false;
                    }
                }
                catch (Exception ex)
                {
                    AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ErrorCreatingPDF, fullPathTofile, ex.Message), progressWindow);
                    return false;
                }
            }

            string defaultExtension = ".xlsx";
            if (toPDF)
            { defaultExtension = ".pdf"; }
            string myFileName = MakeValidFileName(scenarioID);
            // The name is scenario[report].ext: scenario "Option A" with report "Costs.pfl" as PDF
            // gives "Option A[Costs].pdf". If that exists, "Option A[Costs_1].pdf" is tried, then
            // _2, and so on until a free name is found.
            string theOutputFile = myFileName + "[" + Path.GetFileNameWithoutExtension(fullPathTofile) + "]" + defaultExtension;
            int ind = 1;
            while (File.Exists(outputFolder + theOutputFile))
            {
                theOutputFile = myFileName + "[" + Path.GetFileNameWithoutExtension(fullPathTofile) + "_" + ind.ToString() + "]" + defaultExtension;
                ind++;
            }
            try
            {
                if (!toPDF)
                {
                    // pflWorkbook is always set on this branch, since a null workbook already
                    // returned false above.
                    pflWorkbook.SaveAs(outputFolder + theOutputFile, SpreadsheetGear.FileFormat.OpenXMLWorkbook);
                    pflWorkbook.Close();
                }
                else
                {
                    // Dispose on the BinaryWriter also closes the FileStream it wraps.
                    BinaryWriter Writer = new BinaryWriter(System.IO.File.Open(outputFolder + theOutputFile, System.IO.FileMode.OpenOrCreate));
                    Writer.Write(pfl);
                    Writer.Dispose();
                }
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ReportSuccessfullyCreated, theOutputFile, Path.GetFileName(fullPathTofile)), progressWindow);
            }
            catch (Exception ex)
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotSaveReport, outputFolder + theOutputFile, ex.Message), progressWindow);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Publishes which report is calling, fires the user event
        /// "On_Before_Create_Analytic_Report", then clears the context on both paths so later calls
        /// start clean. A true result from FireUserEvent is treated as an error and returns a
        /// message; an empty string means go on.
        /// </summary>
        private string PreProcessTheReport(string fullPathToCallingReport)
        {
            _estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = fullPathToCallingReport;
            _estimate._InterfaceFrmEstimate.DataSourceFileName = "";
            _estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.REPORTS_MENU;
            if (_estimate._InterfaceFrmEstimate.FireUserEvent("On_Before_Create_Analytic_Report"))
            {
                _estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = "";
                _estimate._InterfaceFrmEstimate.DataSourceFileName = "";
                _estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.None;
                return LorsaTro.Ui.Properties.Resources.ErrorInEventCreateAnalyticReport;
            }
            _estimate._InterfaceFrmEstimate.DataSourceCallingReportFileName = "";
            _estimate._InterfaceFrmEstimate.DataSourceFileName = "";
            _estimate._InterfaceFrmEstimate.DataSourceCaller = Ixdaza.UserApi.DataSourceOrigin.None;
            return "";
        }

        /// <summary>
        /// Steps: check edition and file, run the pre-create event, collect the fields the report
        /// needs, build a data source workbook from the estimate, save it to a temp file, and
        /// render the report from it under a unique output name. The temp files are then removed.
        /// </summary>
        private bool CreateMRTorEXCELreport(string fullPathTofile, bool toPDF, string outputFolder, string scenarioID, bool excelTypeReport, CreateDocumentsProgressBarsForm progressWindow)
        {
            if (_notAnUltimateVersion)
            {
                // This message box pops up for each report sent here; the failure then ends the
                // run.
                MessageBox.Show(LorsaTro.Ui.Properties.Resources.PurchaseULTIMATE, "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return false;
            }
            if (!ReportDoExist(fullPathTofile, progressWindow))
            {
                // Logged in addition to the message ReportDoExist already wrote.
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotFineReport, Path.GetFileName(fullPathTofile)), progressWindow);
                return false;
            }
            string error = PreProcessTheReport(fullPathTofile);
            if (!string.IsNullOrEmpty(error))
            {
                AddToLog(error, progressWindow);
                return false;
            }
            // GetTempFileName creates an empty "tmpX.tmp" file. The data source goes to
            // "tmpX.tmp.xlsx", and both names are deleted after rendering by stripping the
            // 5-character ".xlsx" suffix.
            string targetFileName = Path.GetTempFileName() + ".xlsx";
            bool groupByCollapse = false;
            bool overheadPerHour = false;
            bool onlyCurrentEstimate = false;
            bool excelUseMultipleLinesTable = false;
            string excelMultipleLinesTableSheet = "";
            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CollectingFields, Path.GetFileName(fullPathTofile)), progressWindow);
            List<Ixdaza.CommonApi.FieldForQdvFldConfigFile> fields = null;
            if(!excelTypeReport)
            {
                // Stimulsoft reports list their own fields; the report is loaded with VB as script
                // language, and the three flags are then read from it.
                fields = QDAPI.clQDVAnalytics.GetFieldsRequestedByStimulsoftReportForAPI(fullPathTofile);
                Stimulsoft.Report.StiReport theReport = new Stimulsoft.Report.StiReport();
                theReport.ScriptLanguage = Stimulsoft.Report.StiReportLanguageType.VB;
                theReport.Load(fullPathTofile);
                Stimulsoft.Report.Dashboard.StiCacheCleaner.Clean(theReport);
                theReport.Dispose();
                groupByCollapse = QDAPI.clQDVAnalytics.DoesReportRequiresCollapsedGroups(theReport);
                overheadPerHour = QDAPI.clQDVAnalytics.DoesReportRequiresOverheadMinute(theReport);
                onlyCurrentEstimate = QDAPI.clQDVAnalytics.DoesReportRequiresDatabaseOfEstimate(theReport);
            }
            else
            {
                // Excel reports return the fields and set all five flags through the ref
                // parameters.
                fields = QDAPI.clQDVAnalytics.GetFieldsRequestedByExcelReportForAPI(fullPathTofile, ref groupByCollapse, ref overheadPerHour, ref onlyCurrentEstimate, ref excelUseMultipleLinesTable, ref excelMultipleLinesTableSheet);
            }
            // Only null stops here; an empty field list still goes on to build a data source.
            if (fields == null)
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotGetListOfFields, Path.GetFileName(fullPathTofile)), progressWindow);
                return false;
            }

            if (biGenerator == null)
            {
                biGenerator = new BIGenerator(_estimate);
            }
            string statusMessage = null;
            List<string> tempFiles = new List<string>();
            // Builds one workbook with the requested fields from the estimate as now computed. It
            // fills tempFiles with helper files to delete afterwards, and explains a null result
            // in statusMessage.
            IWorkbook thefinalWorkbook = biGenerator.GetDataSourceFromEstimate(fields, groupByCollapse, overheadPerHour, onlyCurrentEstimate, fullPathTofile, ref tempFiles, out statusMessage, "001000000000000000000000");
            if(thefinalWorkbook == null)
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotBuildDataSource, Path.GetFileName(fullPathTofile), statusMessage), progressWindow);
                return false;
            }
            try
            {
                // The finally closes the workbook whether or not saving worked; close errors are
                // ignored.
                thefinalWorkbook.SaveAs(targetFileName, FileFormat.OpenXMLWorkbook);
            }
            catch (Exception ex)
            { 
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotCreateDataSource, Path.GetFileName(fullPathTofile), targetFileName, ex.Message), progressWindow);
                return false;
            }
            finally
            {
                try
                {
                    thefinalWorkbook.Close();
                }
                catch { }
            }
            // Helper files are deleted once the data source is saved; a file that cannot be
            // deleted is left in place.
            foreach(string aFile in tempFiles)
            {
                try { File.Delete(aFile); } catch { }
            }
            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.DataSourceSuccessfullyCreated, Path.GetFileName(fullPathTofile), targetFileName), progressWindow);

            // A macro-enabled .xlsm template keeps its extension, but PDF output overrides both.
            string defaultExtension = ".xlsx";
            if (Path.GetExtension(fullPathTofile).ToLower() == ".xlsm")
            { defaultExtension = ".xlsm"; }
            if (toPDF)
            { defaultExtension = ".pdf"; }
            string myFileName = MakeValidFileName(scenarioID);
            string theOutputFile = myFileName + "[" + Path.GetFileNameWithoutExtension(fullPathTofile) + "]" + defaultExtension;
            int ind = 1;
            while (File.Exists(outputFolder + theOutputFile))
            {
                theOutputFile = myFileName + "[" + Path.GetFileNameWithoutExtension(fullPathTofile) + "_" + ind.ToString() + "]" + defaultExtension;
                ind++;
            }
            string result = null;
            if (!excelTypeReport)
            {
                // A non-empty result string is the renderer's error text and marks failure below.
                result = biGenerator.CreateStimulsoftReportFileFromDataSource(fullPathTofile, targetFileName, outputFolder + theOutputFile);
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.RemovingUselessDataSource, targetFileName), progressWindow);
            }
            else
            {
                result = biGenerator.CreateExcelReportFileFromDataSource(fullPathTofile, targetFileName, outputFolder + theOutputFile);
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.RemovingUselessDataSource, targetFileName), progressWindow);
            }
            // Both temp names are deleted whatever the render result, before success is judged.
            DeleteFile(targetFileName);
            DeleteFile(targetFileName.Substring(0, targetFileName.Length - ".xlsx".Length));
            // Success needs both an existing output file and an empty result; either one alone
            // counts as failure.
            if (!File.Exists(outputFolder + theOutputFile) || !string.IsNullOrEmpty(result))
            {
                AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.CannotGenerateTheFile, Path.GetFileName(fullPathTofile), result), progressWindow);
                return false;
            }
            AddToLog(string.Format(LorsaTro.Ui.Properties.Resources.ReportSuccessfullyCreated, theOutputFile, Path.GetFileName(fullPathTofile)), progressWindow);
            return true;
        }

        /// <summary>
        /// Returns false on any error instead of throwing; the callers in this class ignore the
        /// result.
        /// </summary>
        private bool DeleteFile(string fullFileName)
        {
            try
            {
                File.Delete(fullFileName);
                return true;
            }
            catch
            { return false; }
        }
    }
}
