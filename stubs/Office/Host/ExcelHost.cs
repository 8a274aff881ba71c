// Stand-in for Excel's part in running an add-in (Excel, the host program, is not here): as Excel does, it
// gives the add-in a domain of its own (its folder, its .dll.config), starts the Excel stand-in with a
// new workbook there, loads the add-in assembly, creates its add-in class (the
// Microsoft.Office.Tools.AddInBase it holds) with the application, asks for its ribbons, raises
// Startup and the ribbons' Load, then plays the user's steps given on the command line, prints the
// ribbon, the task panes, every dialog shown (closed as its Close box does) and the workbook's
// sheets, and raises Shutdown.
//   ExcelHost <add-in.dll> [step ...]
//   select=Sheet1!A1:E12   selects those cells (their sheet becomes the active one)
//   btnNAME or "Label"      clicks the ribbon control of that name or label (items of dynamic menus included;
//                           a gallery is opened and its first item picked)
//   btnNAME=<file>          clicks it and types <file> into the file dialog it opens
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Office.Tools;
using Microsoft.Office.Tools.Ribbon;
using Excel = Microsoft.Office.Interop.Excel;

namespace ExcelHost
{
    public static class Program
    {
        private const string AddInDomainName = "add-in";

        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 0)
            {
                Console.Error.WriteLine("usage: ExcelHost <add-in.dll> [select=Sheet!A1:B2 | control | control=file] ...");
                return 2;
            }

            if (AppDomain.CurrentDomain.FriendlyName != AddInDomainName)
            {
                // Windows gives every program the APPDATA folder of the user (add-ins keep their logs there).
                if (string.IsNullOrEmpty(Environment.GetEnvironmentVariable("APPDATA")))
                    Environment.SetEnvironmentVariable("APPDATA", Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));
                string addInFile = System.IO.Path.GetFullPath(args[0]);
                var setup = new AppDomainSetup { ApplicationBase = System.IO.Path.GetDirectoryName(addInFile), ConfigurationFile = addInFile + ".config" };
                AppDomain domain = AppDomain.CreateDomain(AddInDomainName, null, setup);
                return domain.ExecuteAssembly(typeof(Program).Assembly.Location, args);
            }

            var excel = new Excel.Application { Visible = true };
            excel.Workbooks.Add();

            AddInBase addIn = LoadAddIn(excel, args[0]);
            RibbonBase[] ribbons = addIn.GetRibbons();
            addIn.OnStartup();
            foreach (RibbonBase ribbon in ribbons) ribbon.OnLoad();
            Console.WriteLine("add-in " + addIn.GetType().FullName + " loaded");
            PrintRibbons(ribbons);

            foreach (string step in args.Skip(1))
            {
                Console.WriteLine("> " + step);
                int equal = step.IndexOf('=');
                string name = equal < 0 ? step : step.Substring(0, equal);
                string value = equal < 0 ? null : step.Substring(equal + 1);
                if (name == "select")
                {
                    string[] parts = value.Split('!');
                    Excel.Worksheet sheet = excel.ActiveWorkbook.Worksheets[parts[0]];
                    sheet.Activate();
                    sheet.Range[parts[1]].Select();
                    continue;
                }
                RibbonControl control = ribbons.Select(r => FindControl(r, name)).FirstOrDefault(c => c != null);
                if (control == null)
                {
                    Console.WriteLine("  no ribbon control named " + name);
                    continue;
                }
                using (Timer watcher = WatchDialogs(value))
                {
                    // An error of the add-in's command does not end Excel: it is reported and the next step runs.
                    try { Click(control); }
                    catch (Exception ex) { Console.WriteLine("  the command failed: " + ex); }
                }
                Application.DoEvents();
            }

            Console.WriteLine("ribbon after the steps:");
            PrintRibbons(ribbons);
            foreach (CustomTaskPane pane in TaskPanes(addIn))
                Console.WriteLine("task pane \"" + pane.Title + "\": " + (pane.Visible ? "shown" : "hidden") + ", " + pane.Control.GetType().Name);
            foreach (Excel.Workbook book in excel.Workbooks)
                foreach (Excel.Worksheet sheet in book.Worksheets)
                    Console.WriteLine("sheet " + sheet.Name + (sheet.Visible == Excel.XlSheetVisibility.xlSheetVisible ? "" : " (hidden)"));

            addIn.OnShutdown();
            foreach (RibbonBase ribbon in ribbons) ribbon.OnClose();
            return 0;
        }

        /// <summary>Creates the add-in class of the assembly with the application, as Excel does when it loads the add-in.</summary>
        public static AddInBase LoadAddIn(Excel.Application excel, string addInFile)
        {
            Assembly assembly = Assembly.LoadFrom(addInFile);
            Type addInType = assembly.GetExportedTypes().First(t => typeof(AddInBase).IsAssignableFrom(t) && !t.IsAbstract);
            return (AddInBase)Activator.CreateInstance(addInType, excel);
        }

        /// <summary>The ribbon control of that name or label; a dynamic menu is opened (its items loaded) to look among its items.</summary>
        public static RibbonControl FindControl(RibbonBase ribbon, string name)
        {
            foreach (RibbonTab tab in ribbon.Tabs)
            {
                if (tab.Name == name) return tab;
                foreach (RibbonGroup group in tab.Groups)
                {
                    if (group.Name == name) return group;
                    foreach (RibbonControl control in group.Items)
                    {
                        if (control.Name == name || control.Label == name) return control;
                        if (control is RibbonMenu menu)
                        {
                            if (menu.Dynamic && !menu.Items.Any()) menu.PerformItemsLoading();
                            RibbonControl item = menu.Items.FirstOrDefault(i => i.Name == name || i.Label == name);
                            if (item != null) return item;
                        }
                    }
                }
            }
            return null;
        }

        private static void Click(RibbonControl control)
        {
            if (!control.Enabled) { Console.WriteLine("  " + control.Name + " is disabled"); return; }
            switch (control)
            {
                case RibbonButton button: button.PerformClick(); break;
                case RibbonMenu menu: menu.PerformItemsLoading(); break;
                case RibbonGallery gallery: gallery.PerformClick(0); break;
                default: Console.WriteLine("  " + control.Name + " is no button"); break;
            }
        }

        private static IEnumerable<CustomTaskPane> TaskPanes(AddInBase addIn)
        {
            FieldInfo field = addIn.GetType().GetField("CustomTaskPanes", BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic);
            return field?.GetValue(addIn) as CustomTaskPaneCollection ?? Enumerable.Empty<CustomTaskPane>();
        }

        private static void PrintRibbons(IEnumerable<RibbonBase> ribbons)
        {
            foreach (RibbonBase ribbon in ribbons)
                foreach (RibbonTab tab in ribbon.Tabs.Where(t => t.Visible))
                {
                    Console.WriteLine("tab " + tab.Label);
                    foreach (RibbonGroup group in tab.Groups.Where(g => g.Visible))
                        Console.WriteLine("  " + (group.Label == "" ? group.Name : group.Label) + ": " + string.Join(", ", group.Items.Where(c => c.Visible)
                            .Select(c => c.Name + " \"" + c.Label + "\"" + (c.Enabled ? "" : " (disabled)"))));
                }
        }

        /// <summary>
        /// While a command runs, each dialog it shows is printed (title and texts) and closed; a file dialog is
        /// given the file name when one is given.
        /// </summary>
        private static Timer WatchDialogs(string fileName)
        {
            var timer = new Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().ToList())
                {
                    if (!form.Modal || !form.Visible) continue;
                    if (fileName != null && TypeFileName(form, fileName))
                    {
                        Console.WriteLine("  file dialog: " + fileName);
                        fileName = null;
                        continue;
                    }
                    Console.WriteLine("  dialog \"" + form.Text + "\": " + string.Join(" | ", Texts(form)));
                    form.Close();
                }
            };
            timer.Start();
            return timer;
        }

        private static IEnumerable<string> Texts(Control parent)
        {
            foreach (Control control in parent.Controls)
            {
                if (!control.Visible) continue;
                if (!(control is ButtonBase) && !string.IsNullOrWhiteSpace(control.Text) && !(control is Form)) yield return control.Text.Trim();
                foreach (string text in Texts(control)) yield return text;
            }
        }

        /// <summary>Types the file name into the dialog of a FileDialog (mono's) and presses its Open/Save button.</summary>
        private static bool TypeFileName(Form form, string fileName)
        {
            const BindingFlags flags = BindingFlags.Instance | BindingFlags.NonPublic;
            var dialog = form.GetType().GetField("owner", flags)?.GetValue(form) as FileDialog;
            if (dialog == null) return false;
            ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", flags).GetValue(dialog)).Text = fileName;
            ((Button)typeof(FileDialog).GetField("openSaveButton", flags).GetValue(dialog)).PerformClick();
            return true;
        }
    }
}
