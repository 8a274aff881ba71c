/*
 * Lets the user pick which columns to import for each domain, editing the caller's selection
 * dictionary in place. The left list shows the keys of Content and is checked where Selected
 * already has that key. Selecting a domain rebuilds the right list from that domain's column
 * mappings. Checking a column adds its Mnemonic under the selected domain, and unchecking a domain
 * clears its columns and drops its key. OK and Cancel only set DialogResult, so the caller sees
 * every change either way.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;

namespace ZenreNex
{
    public partial class frmChooseImportColumns : Form
    {
        /// <summary>
        /// Maps each domain name to the columns that can be offered for it.
        /// </summary>
        private Dictionary<string, List<RWColumnMapping>> Content = null;
        /// <summary>
        /// Maps each checked domain to its chosen Mnemonic values; it is the caller's own
        /// dictionary object.
        /// </summary>
        private Dictionary<string, List<string>> Selected;
        public frmChooseImportColumns(Dictionary<string, List<RWColumnMapping>> Content, ref Dictionary<string, List<string>> SelectedColumns)
        {
            InitializeComponent();
            clbDOMAIN.DisplayMember = "Text";
            clbDOMAIN.ValueMember = "Value";

            clbITEMS.DisplayMember = "Text";
            clbITEMS.ValueMember = "Value";


            this.Content = Content;
            this.Selected = SelectedColumns;
            FillLists();

            // Handlers are attached only after FillLists. Setting index 0 then raises
            // SelectedIndexChanged, which fills the items list for the first domain.
            clbDOMAIN.SelectedIndexChanged += ClbDOMAIN_SelectedIndexChanged;
            clbDOMAIN.ItemCheck += ClbDOMAIN_ItemCheck;
            clbITEMS.ItemCheck += ClbITEMS_ItemCheck;

            if (clbDOMAIN.Items.Count > 0)
            {
                clbDOMAIN.SelectedIndex = 0;
            }

        }

        private void ClbITEMS_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            CheckedListBox clb = (CheckedListBox)sender;

            if (e.NewValue == CheckState.Checked)
            {
                // When the domain is not yet checked, this raises ClbDOMAIN_ItemCheck, which
                // creates the Selected entry before Selected[domaine] is read below.
                this.clbDOMAIN.SetItemChecked(this.clbDOMAIN.SelectedIndex, true);
                string value = ((ListBoxItem)clb.Items[e.Index]).Value;
                string domaine = ((ListBoxItem)clbDOMAIN.SelectedItem).Value;
                if (!Selected[domaine].Contains(value))
                {
                    Selected[domaine].Add(value);
                }
            }
            if (e.NewValue == CheckState.Unchecked)
            {
                string value = ((ListBoxItem)clb.Items[e.Index]).Value;
                string domaine = ((ListBoxItem)clbDOMAIN.SelectedItem).Value;
                if (Selected[domaine].Contains(value))
                {
                    Selected[domaine].Remove(value);
                }
            }
        }

        private void ClbDOMAIN_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            CheckedListBox clb = (CheckedListBox)sender;
            if (e.NewValue == CheckState.Checked)
            {
                string domaine = ((ListBoxItem)(clb.Items[e.Index])).Value;
                if (!Selected.ContainsKey(domaine))
                {
                    Selected.Add(domaine, new List<string>());
                }
            }

            if (e.NewValue == CheckState.Unchecked)
            {
                // Each item that changes to unchecked raises ClbITEMS_ItemCheck while the domain
                // key still exists, so its value is removed before the key itself is dropped.
                for (int i = 0; i < clbITEMS.Items.Count; i++)
                {
                    clbITEMS.SetItemChecked(i, false);
                }

                string domaine = ((ListBoxItem)(clb.Items[e.Index])).Value;
                if (Selected.ContainsKey(domaine))
                {
                    Selected.Remove(domaine);
                }
            }
        }

        private void ClbDOMAIN_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                string domaine = ((ListBoxItem)(clbDOMAIN.SelectedItem)).Value;
                // An item is checked when its Mnemonic is already stored for this domain, so
                // switching domains shows earlier choices again.
                clbITEMS.Items.Clear();
                foreach (RWColumnMapping R in Content[domaine])
                {
                    ListBoxItem L = new ListBoxItem();
                    L.Value = R.Mnemonic;
                    L.Text = R.DisplayName;
                    clbITEMS.Items.Add(L, Selected.ContainsKey(domaine) && Selected[domaine].Contains(L.Value));
                }
            }
            catch
            {

            }
        }

        private void FillLists()
        {
            clbDOMAIN.Items.Clear();
            clbITEMS.Items.Clear();
            foreach (var item in Content)
            {
                ListBoxItem L = new ListBoxItem()
                {
                    Text = item.Key,
                    Value = item.Key
                };
                // Key serves as both the label and the value.
                clbDOMAIN.Items.Add(L, Selected.ContainsKey(item.Key));
            }
        }

        private void BtnCANCEL_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void BtnOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }

    /// <summary>
    /// Its property names match the DisplayMember and ValueMember set on both lists, so Text is
    /// shown and Value holds a domain key or a Mnemonic.
    /// </summary>
    public class ListBoxItem
    {
        public string Text { get; set; }
        public string Value { get; set; }
    }
}
