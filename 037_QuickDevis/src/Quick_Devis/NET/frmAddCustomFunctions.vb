Namespace Quick_Devis.NET
''' <summary>
''' Dialog listing custom functions, with a check box to activate each one; its rows are fixed
''' entries built on load.
''' </summary>
Public Class frmAddCustomFunctions
    ''' <summary>
    ''' Sorting is Ascending, so rows appear ordered by their first-column text rather than the
    ''' order they were added.
    ''' </summary>
    Private Sub frmAddCustomFunctions_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Set the view to show details.
        ListView1.View = View.Details
        ' Allow the user to edit item text.
        ListView1.LabelEdit = True
        ' Allow the user to rearrange columns.
        ListView1.AllowColumnReorder = True
        ' Display check boxes.
        ListView1.CheckBoxes = True
        ' Select the item and subitems when selection is made.
        ListView1.FullRowSelect = True
        ' Display grid lines.
        ListView1.GridLines = True
        ' Sort the items in the list in ascending order.
        ListView1.Sorting = SortOrder.Ascending

        ' Create three items and three sets of subitems for each item.
        Dim item1 As New ListViewItem("item1", 0)

        ' Only item1 and item3 start checked; item2 keeps the default of unchecked.
        item1.Checked = True
        ' Item text fills the first column and the subitems fill the next two; with three columns,
        ' the third subitem is stored but not shown in Details view.
        item1.SubItems.Add("1")
        item1.SubItems.Add("2")
        item1.SubItems.Add("3")
        Dim item2 As New ListViewItem("item2", 1)

        item2.SubItems.Add("4")
        item2.SubItems.Add("5")
        item2.SubItems.Add("6")
        Dim item3 As New ListViewItem("item3", 0)

        item3.Checked = True
        item3.SubItems.Add("7")
        item3.SubItems.Add("8")
        item3.SubItems.Add("9")

        ' Create columns for the items and subitems.
        ' Width of -2 indicates auto-size.
        ListView1.Columns.Add("Activate?", -2, HorizontalAlignment.Left)
        ListView1.Columns.Add("Function Name", -2, HorizontalAlignment.Left)
        ListView1.Columns.Add("Type", -2, HorizontalAlignment.Center)


        'Add the items to the ListView.
        ListView1.Items.AddRange(New ListViewItem() {item1, item2, item3})
        ' Create two ImageList objects.
        Dim imageListSmall As New ImageList()
        Dim imageListLarge As New ImageList()

    End Sub
End Class
End Namespace
