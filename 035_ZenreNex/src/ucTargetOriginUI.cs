/*
 * A WinForms control lets the user edit one TargetOrigin in a PropertyGrid, by wrapping it in a
 * TargetOriginProperty whose setters write straight into the origin and flag the control as
 * modified. Area properties hold RangeAddress values: the modal RangeAddressEditor captures the
 * current Excel selection, and the area setter turns that selection into a column number while
 * widening the origin's row and column bounds. GetAddress rebuilds a one-column A1 address from
 * StartRow..LastRow and a stored column, with -1 meaning unset. The control reloads its origin
 * whenever Global.TargetOriginsChanged fires, looking it up by OriginName, and
 * PropertyOrderAttribute with PropertyOrderPair carries the ordering numbers for grid properties.
 */
using Microsoft.Office.Interop.Excel;
using ZenreNex;
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace ZenreNex
{
    public class ucTargetOriginUI : UserControl
    {
        #region "Variables"
        /// <summary>
        /// These hover fields are static, so every instance of the control shares them; hover state
        /// set by one control is seen by all the others.
        /// </summary>
        private static bool mouseHoverInProgress = false;
        private static bool mouseHoverEnabled = false;
        private static Microsoft.Office.Interop.Excel.Shape shape = null;
        /// <summary>
        /// The timer is also static, and each constructor adds its own Tick handler to it, so one
        /// tick runs the handler of every live instance until Dispose removes it.
        /// </summary>
        private static System.Windows.Forms.Timer timerHover = new System.Windows.Forms.Timer();
        private TargetOrigin origin;
        private bool isModified = false;
        private string originName;
        private Worksheet shapeSheet = null;
        /// <summary>
        /// The last cell event is kept here so that TimerHover_Tick can replay it;
        /// DgREPART_CellMouseLeave clears both fields.
        /// </summary>
        private DataGridViewCellEventArgs svgDataGridViewCellEventArgs = null;
        private object svgSender = null;
        #endregion
       
        #region "Properties"
        public TargetOrigin Origin
        {
            get { return origin; }
            // Assigning Origin always rebuilds the property grid through OriginSet, even when the
            // same instance is assigned again.
            set { origin = value; OriginSet(value); }
        }
        public bool IsModified
        {
            get { return isModified; }
            // The null-conditional call lets the flag be set before TaskPane is assigned; in that
            // case only the local field changes.
            set { isModified = value; TaskPane?.SetModified(value); }

        }
        /// <summary>
        /// This is the key that G_TargetOriginsChanged looks up in Global.TargetOrigins to reload
        /// this control's origin.
        /// </summary>
        public string OriginName
        {
            get { return originName; }
            set { originName = value; }
        }
        public ucTaskPanePricingTool TaskPane { get; set; }
        #endregion

       
        #region "Events"
        public ucTargetOriginUI()
        {
            InitializeComponent();
            // Both subscriptions are removed in Dispose; the static timer and the global event
            // would otherwise keep references to a disposed control.
            timerHover.Tick += TimerHover_Tick;
            timerHover.Enabled = false;
            Global.TargetOriginsChanged += G_TargetOriginsChanged;
        }
        private void G_TargetOriginsChanged(object sender, EventArgs e)
        {
            // The origin is reloaded only when the name is still present; if the name is gone, the
            // control keeps showing its previous origin.
            if (Global.TargetOrigins.ContainsKey(originName))
            {
                Origin = Global.TargetOrigins[originName];
            }
        }
        private void TimerHover_Tick(object sender, EventArgs e)
        {
            // Each tick enables hover and then replays the stored cell event, if there is one.
            mouseHoverEnabled = true;
            if (svgSender != null)
            {
                DgREPART_CellMouseEnter(svgSender, svgDataGridViewCellEventArgs);
            }
        }
        private void DgREPART_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            // Only column 1 is handled, and only while a hover is in progress; all other leaves
            // return without touching the timer or the shape.
            if (e.ColumnIndex != 1)
            {
                return;
            }
            if (mouseHoverInProgress == false)
            {
                return;
            }

            if (shape != null)
            {
                shape.Visible = Microsoft.Office.Core.MsoTriState.msoFalse;
            }
            // The timer is stopped and the stored event is cleared, so a later tick has nothing to
            // replay.
            timerHover.Stop();
            timerHover.Enabled = false;
            mouseHoverEnabled = false;
            svgSender = null;
            svgDataGridViewCellEventArgs = null;
        }
        private void DgREPART_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
        }
        
        private void DgREPART_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            // The grid cell's own contents are not used; the current Excel selection supplies both
            // the bounds and the column.
            Range range = Globals.ThisAddIn.Application.Selection;

            (int startRow, int startCol, int lastRow, int lastCol) = ExcelFeatures.GetCornersOfRange(range); ;
            Worksheet sheet = range.Worksheet;
            var wb = Globals.ThisAddIn.Application.ActiveWorkbook;
            origin.WorkbookFilePath = wb.FullName;
            origin.WorkbookName = wb.Name;
            origin.WorksheetName = sheet.Name;
            // -1 marks an unset bound, so the first selection is taken as is and later ones only
            // widen the area. For example, StartRow 5 and LastRow 20 followed by a selection of
            // rows 3..10 give StartRow 3 and LastRow 20.
            if (origin.StartRow == -1)
                origin.StartRow = startRow;
            else
                origin.StartRow = Math.Min(origin.StartRow, startRow);
            if (origin.StartCol == -1)
                origin.StartCol = startCol;
            else
                origin.StartCol = Math.Min(origin.StartCol, startCol);
            if (origin.LastRow == -1)
                origin.LastRow = lastRow;
            else
                origin.LastRow = Math.Max(origin.LastRow, lastRow);
            if (origin.LastCol == -1)
                origin.LastCol = lastCol;
            else
                origin.LastCol = Math.Max(origin.LastCol, lastCol);

            // The grid row picks which column field receives the selection's first column; a row
            // index above 4 only widens the bounds and sets no column.
            switch (e.RowIndex)
            {
                case 0: // 0: Level
                    origin.ColPosLevel = startCol;
                    break;
                case 1: // 1: Item 
                    origin.ColPosItem = startCol;
                    break;
                case 2: // 2: Description
                    origin.ColPosDescription = startCol;
                    break;
                case 3: // 3: Value
                    origin.ColPosValue = startCol;
                    break;
                case 4: // 4: Alternative
                    origin.ColPosValueOption = startCol;
                    break;
            }
        }

        /// <summary>
        /// Each of the four assignments goes through a TargetOriginProperty setter that writes the
        /// value back into the origin and sets IsModified, so loading an origin also marks the
        /// control as modified.
        /// </summary>
        private void OriginSet(TargetOrigin to)
        {
            TargetOriginProperty tp = new TargetOriginProperty(this, to);
             
            tp.WorkbookName = to.WorkbookName;
            tp.WorkbookPath = to.WorkbookFilePath;
            tp.WorksheetName = to.WorksheetName;
            tp.ManualZone = to.ManualZone;

            pgORIGIN.SelectedObject = tp;
        }
        /// <summary>
        /// Every bound except LastCol, and the column itself, must be set (not -1), and both names
        /// must be non-empty, or "N/A" is returned. The range is built on the active sheet, not on
        /// the named workbook or sheet, and the names serve only as the gate. For example, StartRow
        /// 2, LastRow 10 and a set column yield a single-column address spanning rows 2 to 10.
        /// </summary>
        public string GetAddress(TargetOrigin Target, int Column)
        {
            string retVal;
            if (!string.IsNullOrEmpty(Target.WorkbookName) && !string.IsNullOrEmpty(Target.WorksheetName) && Target.StartRow != -1 && Target.StartCol != -1 && Target.LastRow != -1 && Column != -1)
            {
                var range = ExcelFeatures.GetRange(Globals.ThisAddIn.Application.ActiveSheet, Target.StartRow, Column, Target.LastRow, Column);

                retVal = range.Address[XlReferenceStyle.xlA1];
                // The COM wrapper for the range is released as soon as its address string has been
                // read.
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(range);
            }
            else
                retVal = "N/A";
            return retVal;
        }
        /// <summary>
        /// Column 2 shows addresses, and the row-to-field mapping matches
        /// DgREPART_CellContentClick. A row above 4 leaves refPos at -1, so it shows "N/A".
        /// </summary>
        private void DgREPART_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e != null && e.ColumnIndex == 2)
            {
                DataGridView dgv = (DataGridView)sender;
                int refPos = -1;
                switch (e.RowIndex)
                {
                    case 0: // 0: Level
                        refPos = origin.ColPosLevel;
                        break;
                    case 1: // 1: Item 
                        refPos = origin.ColPosItem;
                        break;
                    case 2: // 2: Description
                        refPos = origin.ColPosDescription;
                        break;
                    case 3: // 3: Value
                        refPos = origin.ColPosValue;
                        break;
                    case 4: // 4: Alternative
                        refPos = origin.ColPosValueOption;
                        break;
                }

                dgv.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = GetAddress(origin, refPos);
            }
        }

        #endregion

        #region "Buttons"
        /// <summary>
        /// Every position and bound goes back to the -1 unset marker, and every string is cleared.
        /// Refreshing the grid makes the area getters recompute, so all areas then show "N/A".
        /// </summary>
        private void BtnRESET_Click(object sender, EventArgs e)
        {
            origin.ColPosLevel = -1;
            origin.ColPosItem = -1;
            origin.ColPosDescription = -1;
            origin.ColPosValue = -1;
            origin.ColPosValueOption = -1;
            origin.StartRow = -1;
            origin.StartCol = -1;
            origin.LastRow = -1;
            origin.LastCol = -1;
            origin.Description = "";
            origin.ColPosValueNumberFormat = "";
            origin.WorkbookFilePath = "";
            origin.WorkbookName = "";
            origin.WorksheetName = "";
            origin.ManualZone = false;

            pgORIGIN.Refresh();
            IsModified = true;
        }
        private void BtnDELETE_Click(object sender, EventArgs e)
        {
            // Removal is left to the task pane; TaskPane must already be assigned for this call to
            // succeed.
            TaskPane.DeleteTargetOrigin(this);
        }
        #endregion
        private void tbDESCRIPTION_Validated(object sender, EventArgs e)
        {
            IsModified = true;
        }

        #region "Designer"
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnDELETE;
        private System.Windows.Forms.Button btnRESET;
        private System.Windows.Forms.PropertyGrid pgORIGIN;

        /// <summary>
        /// The static timer is not disposed here, because other instances share it; only this
        /// instance's handlers are detached from the timer and from the global event.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            if (disposing)
            {
                timerHover.Tick -= TimerHover_Tick;
                Global.TargetOriginsChanged -= G_TargetOriginsChanged;
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnDELETE = new System.Windows.Forms.Button();
            this.btnRESET = new System.Windows.Forms.Button();
            this.pgORIGIN = new System.Windows.Forms.PropertyGrid();
            this.tableLayoutPanel1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.ColumnCount = 1;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.panel1, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.pgORIGIN, 0, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 48F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(904, 408);
            this.tableLayoutPanel1.TabIndex = 3;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnDELETE);
            this.panel1.Controls.Add(this.btnRESET);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(3, 3);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(898, 42);
            this.panel1.TabIndex = 3;
            // 
            // btnDELETE
            // 
            this.btnDELETE.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left));
            this.btnDELETE.Location = new System.Drawing.Point(81, 0);
            this.btnDELETE.Name = "btnDELETE";
            this.btnDELETE.Size = new System.Drawing.Size(89, 42);
            this.btnDELETE.TabIndex = 1;
            this.btnDELETE.Text = "Delete";
            this.btnDELETE.UseVisualStyleBackColor = true;
            this.btnDELETE.Click += new System.EventHandler(this.BtnDELETE_Click);
            // 
            // btnRESET
            // 
            this.btnRESET.Dock = System.Windows.Forms.DockStyle.Left;
            this.btnRESET.Location = new System.Drawing.Point(0, 0);
            this.btnRESET.Name = "btnRESET";
            this.btnRESET.Size = new System.Drawing.Size(75, 42);
            this.btnRESET.TabIndex = 0;
            this.btnRESET.Text = "Reset";
            this.btnRESET.UseVisualStyleBackColor = true;
            this.btnRESET.Click += new System.EventHandler(this.BtnRESET_Click);
            // 
            // pgORIGIN
            // 
            this.pgORIGIN.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pgORIGIN.Location = new System.Drawing.Point(3, 51);
            this.pgORIGIN.Name = "pgORIGIN";
            this.pgORIGIN.Size = new System.Drawing.Size(898, 354);
            this.pgORIGIN.TabIndex = 7;
            // 
            // ucTargetOriginUI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(11F, 24F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Controls.Add(this.tableLayoutPanel1);
            this.DoubleBuffered = true;
            this.Name = "ucTargetOriginUI";
            this.Size = new System.Drawing.Size(904, 408);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }

    /// <summary>
    /// Adapter shown in the PropertyGrid: getters read the wrapped TargetOrigin, and setters write
    /// to it and set the parent's IsModified. PropertyOrder numbers give each property's position;
    /// for example, ManualZone (21) comes before WorkbookName (22) within Source.
    /// </summary>
    [TypeConverter(typeof(PropertySorter))]
    class TargetOriginProperty
    {
        private TargetOrigin origin;
        private ucTargetOriginUI ucParent;
        private string valueAreaFormat;

        [System.ComponentModel.Category("General")]
        [CustomDisplayName("PropertyGridDescription"),
        PropertyOrder(1)]
        public string Description
        {
            get { return origin.Description; } 
            set { origin.Description = value; ucParent.IsModified = true; }
        }

        /// <summary>
        /// ReadOnly only blocks typing in the grid; OriginSet and RangeAddressEditor still assign
        /// these properties through their setters.
        /// </summary>
        [System.ComponentModel.Category("Source")]
        [CustomDisplayName("PropertyGridWorkbooksName"),
        ReadOnly(true),
        PropertyOrder(22)]
        public string WorkbookName
        {
            get { return origin.WorkbookName; }
            set { origin.WorkbookName = value; ucParent.IsModified = true; }
        }

        [System.ComponentModel.Category("Source")]
        [CustomDisplayName("PropertyGridWorkbooksPath"),
        ReadOnly(true),
        PropertyOrder(23)]
        public string WorkbookPath
        {
            get { return origin.WorkbookFilePath; }
            set { origin.WorkbookFilePath = value; ucParent.IsModified = true; }
        }

        [System.ComponentModel.Category("Source")]
        [CustomDisplayName("PropertyGridWorksheetsName"),
        ReadOnly(true),
        PropertyOrder(24)]
        public string WorksheetName
        {
            get { return origin.WorksheetName; }
            set { origin.WorksheetName = value; ucParent.IsModified = true; }
        }

        [System.ComponentModel.Category("Source")]
        [CustomDisplayName("PropertyGridManualZone"),
        ReadOnly(true),
        DefaultValue(false),
        PropertyOrder(21)]
        public bool ManualZone
        {
            get { return origin.ManualZone; }
            set { origin.ManualZone = value; ucParent.IsModified = true; }
        }


        /// <summary>
        /// Each area getter overwrites the cached RangeAddress with a freshly computed address, so
        /// the grid always shows the origin's current state rather than what was last assigned.
        /// </summary>
        private RangeAddress depthArea = new RangeAddress();
        [System.ComponentModel.Category("Areas")]
        [CustomDisplayName("PropertyGridDepthArea"),
        PropertyOrder(10)]
        public RangeAddress DepthArea
        {
            get 
            {
                depthArea.SetAddress(ucParent.GetAddress(origin, origin.ColPosLevel) ?? "");
                return depthArea;
            }
            // The grid assigns the RangeAddressEditor result here. PositionFromAddress then reads
            // the live Excel selection, which is the same selection the editor just captured.
            set 
            {
                depthArea = value; 
                origin.ColPosLevel = PositionFromAddress(depthArea.GetAddress());
                ucParent.IsModified = true;
            }
        }

        private RangeAddress itemArea = new RangeAddress();
        [System.ComponentModel.Category("Areas")]
        [CustomDisplayName("PropertyGridItemArea"),
        PropertyOrder(11)]
        public RangeAddress ItemArea
        {
            get
            {
                itemArea.SetAddress(ucParent.GetAddress(origin, origin.ColPosItem) ?? "");
                return itemArea;
            }
            set 
            {
                itemArea = value;
                origin.ColPosItem = PositionFromAddress(itemArea.GetAddress());
                ucParent.IsModified = true;
            }
        }

        private RangeAddress descriptionArea = new RangeAddress();
        [System.ComponentModel.Category("Areas")]
        [CustomDisplayName("PropertyGridDescriptionArea"),
        PropertyOrder(12)]
        public RangeAddress DescriptionArea
        {
            get 
            {
                descriptionArea.SetAddress(ucParent.GetAddress(origin, origin.ColPosDescription) ?? "");
                return descriptionArea;
            }
            set
            {
                descriptionArea = value;
                origin.ColPosDescription = PositionFromAddress(descriptionArea.GetAddress());
                ucParent.IsModified = true;
            }
        }

        private RangeAddress valueArea = new RangeAddress();
        [System.ComponentModel.Category("Areas")]
        [CustomDisplayName("PropertyGridValueArea"),
        PropertyOrder(13)]
        public RangeAddress ValueArea
        {
            get 
            { 
                valueArea.SetAddress(ucParent.GetAddress(origin, origin.ColPosValue) ?? "");
                return valueArea;
            }
            set
            {
                valueArea = value;
                origin.ColPosValue = PositionFromAddress(valueArea.GetAddress());
                ucParent.IsModified = true;
            }
        }

        /// <summary>
        /// NumberFormatList supplies the dropdown values; the backing field only mirrors the
        /// origin's ColPosValueNumberFormat.
        /// </summary>
        [System.ComponentModel.Category("Areas")]
        [CustomDisplayName("PropertyGridValueFormat"),
        TypeConverter(typeof(NumberFormatList)),
        PropertyOrder(14)]
        public string ValueAreaNumberFormat
        {
            get 
            {
                valueAreaFormat = origin.ColPosValueNumberFormat;
                return valueAreaFormat; 
            }
            set 
            {
                valueAreaFormat = value;
                origin.ColPosValueNumberFormat = value;
                ucParent.IsModified = true;
            }
        }

        public TargetOriginProperty(ucTargetOriginUI uc, TargetOrigin to) 
        {
            ucParent= uc;
            origin = to;
        }

        /// <summary>
        /// The Address argument is not read; the column comes from the current Excel selection. As
        /// a side effect, the workbook and sheet names are set and the bounds are widened by the
        /// same min/max rules as DgREPART_CellContentClick. For example, with StartCol 4 and a
        /// selection starting at column 2, StartCol becomes 2 and 2 is returned.
        /// </summary>
        private int PositionFromAddress(string Address)
        {
            Range range = Globals.ThisAddIn.Application.Selection;

            (int startRow, int startCol, int lastRow, int lastCol) = ExcelFeatures.GetCornersOfRange(range); ;
            Worksheet sheet = range.Worksheet;
            var wb = Globals.ThisAddIn.Application.ActiveWorkbook;
            origin.WorkbookFilePath = wb.FullName;
            origin.WorkbookName = wb.Name;
            origin.WorksheetName = sheet.Name;
            if (origin.StartRow == -1)
                origin.StartRow = startRow;
            else
                origin.StartRow = Math.Min(origin.StartRow, startRow);
            if (origin.StartCol == -1)
                origin.StartCol = startCol;
            else
                origin.StartCol = Math.Min(origin.StartCol, startCol);
            if (origin.LastRow == -1)
                origin.LastRow = lastRow;
            else
                origin.LastRow = Math.Max(origin.LastRow, lastRow);
            if (origin.LastCol == -1)
                origin.LastCol = lastCol;
            else
                origin.LastCol = Math.Max(origin.LastCol, lastCol);

            return startCol;
        }
    }


    /// <summary>
    /// Holds an A1 address string. ToString is the text the grid displays, and the Editor attribute
    /// gives the grid a modal button that opens RangeAddressEditor.
    /// </summary>
    [TypeConverter(typeof(ExpandableObjectConverter))]
    [Editor(typeof(RangeAddressEditor), typeof(System.Drawing.Design.UITypeEditor))]
    class RangeAddress
    {
        string address;
        private string Address
        {
            get { return address; }
            set { address = value; }
        }

        public void SetAddress(string s)
        {
            this.Address = s;
        }
        public string GetAddress()
        {
            return this.Address;
        }

        public override string ToString()
        {
            return Address;
        }
    }

    /// <summary>
    /// A modal editor that ignores the incoming value and returns a new RangeAddress built from the
    /// current Excel selection.
    /// </summary>
    class RangeAddressEditor : System.Drawing.Design.UITypeEditor
    {
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(
          ITypeDescriptorContext context)
        {
            return System.Drawing.Design.UITypeEditorEditStyle.Modal;
        }

        public override object EditValue(
          ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // If the host offers no editor service, the returned RangeAddress keeps a null
            // address, and no names are written.
            System.Windows.Forms.Design.IWindowsFormsEditorService
              edSvc = provider.GetService(
                typeof(System.Windows.Forms.Design.IWindowsFormsEditorService))
              as System.Windows.Forms.Design.IWindowsFormsEditorService;

            RangeAddress resolution = new RangeAddress();

            if (edSvc != null && resolution != null)
            {
                var range = Globals.ThisAddIn.Application.Selection;
                resolution.SetAddress(range.Address[XlReferenceStyle.xlA1]);

                // The cast requires the grid's selected object to be a TargetOriginProperty. Its
                // setters update the origin's sheet and workbook names and set IsModified.
                TargetOriginProperty tp = (TargetOriginProperty)context.Instance;
                Worksheet sheet = range.Worksheet;
                tp.WorksheetName = sheet.Name;
                var wb = Globals.ThisAddIn.Application.ActiveWorkbook;
                tp.WorkbookPath = wb.FullName;
                tp.WorkbookName = wb.Name;
            }

            return resolution;
        }

    }
    /// <summary>
    /// Offers a fixed list of number formats as grid dropdown values. GetStandardValuesExclusive is
    /// not overridden, so values outside the list can still be typed.
    /// </summary>
    public class NumberFormatList : StringConverter
    {
        public override Boolean GetStandardValuesSupported(ITypeDescriptorContext context)
        {
            return true;
        }

        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(new String[] { "0.00", "# ##0", "# ##0.00", @"# ##0,00 €;-# ##0,00 €" });
        }
    }

    /// <summary>
    /// Carries the integer position that a property is given by its PropertyOrder attribute.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class PropertyOrderAttribute : Attribute
    {
        private int _order;
        public PropertyOrderAttribute(int order)
        {
            _order = order;
        }
        public int Order
        {
            get { return _order; }
        }
    }

    /// <summary>
    /// Pairs a property name with its order so that a list of pairs can be sorted by Array or List
    /// sorting through IComparable.
    /// </summary>
    public class PropertyOrderPair : IComparable
    {
        int _order;
        string _name;
        public string Name
        {
            get { return _name; }
        }
        public PropertyOrderPair(string name, int order)
        {
            _order = order;
            _name = name;
        }
        /// <summary>
        /// A lower order sorts first, and equal orders fall back to a culture-sensitive
        /// string.Compare of the names. For example, (WorkbookName, 22) compared with (ManualZone,
        /// 21) returns 1, so ManualZone sorts first. Passing an object that is not a
        /// PropertyOrderPair throws InvalidCastException.
        /// </summary>
        public int CompareTo(object obj)
        {
            int objOrder = ((PropertyOrderPair)obj)._order;
            if (objOrder == _order)
            {
                string objName = ((PropertyOrderPair)obj)._name;
                return string.Compare(_name, objName);
            }
            else if (objOrder > _order)
            {
                return -1;
            }
            return 1;
        }
    }
}
