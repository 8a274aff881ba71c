/*
 * Edit dialog based on EditFormBase that hides the base title fields and hands loading and saving
 * to an embedded calendar-list editor.
 */
using System.Windows.Forms;

namespace Ixdaza.Gantt.Dialogs
{
    public partial class CalendarListDialog : EditFormBase
    {
        #region Constructors

        public CalendarListDialog()
        {
            this.InitializeComponent();
            DialogKey = "CalendarListDialog";
            lblTitle.Visible = false;
            txtTitle.Visible = false;
        }

        #endregion

        protected override void GetValues()
        {
            ucCalendarListEdit1.InitData(m_GanttControl, m_Item);
            ucCalendarListEdit1.ucCalendarListTreeView1.InitData(m_GanttControl, m_Item);
            EnableControls();
            ResetModified();
        }

        protected override bool SaveValues(bool FinalSave)
        {
            // With no change recorded, nothing is saved and success is reported.
            if (!Modified)
                return true;

            // Set before the editor saves, so it stays true even when the editor's SaveValues
            // returns false.
            m_CalendarChanged = true;
            return ucCalendarListEdit1.SaveValues(FinalSave);
        }
    }
}
