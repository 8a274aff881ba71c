''' <summary>
''' Copies a snapshot of the main window's menu control tree, read from QDAPI, into nested read-only
''' QDVMenus_Control objects. The constructor reads the top-level controls and copies each one's
''' name, text, type and parent details. RecurseInMenuControls copies the children depth-first in
''' the same way. An exception is recorded as a global error message and not propagated, so Controls
''' can end up Nothing or only partly filled.
''' </summary>
<Obsolete("Removed.")>
Friend Class QDVMenus

#Region "QDVMenus_Control class"

    ''' <summary>
    ''' Its properties expose Friend fields that only the outer class assigns; a node built by the
    ''' outer class always has a Controls list, which is empty for a leaf.
    ''' </summary>
    Public Class QDVMenus_Control

#Region "variables"

        Friend _Name As String = ""
        Friend _Text As String = ""
        Friend _Type As String = ""
        Friend _ParentControlName As String = ""
        Friend _ParentControlText As String = ""
        Friend _ParentControlType As String = ""
        Friend _Controls As List(Of QDVMenus_Control) = Nothing

#End Region

#Region "properties"

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property Text() As String
            Get
                Return _Text
            End Get
        End Property

        Public ReadOnly Property Type() As String
            Get
                Return _Type
            End Get
        End Property

        Public ReadOnly Property ParentControlName() As String
            Get
                Return _ParentControlName
            End Get
        End Property

        Public ReadOnly Property ParentControlText() As String
            Get
                Return _ParentControlText
            End Get
        End Property

        Public ReadOnly Property ParentControlType() As String
            Get
                Return _ParentControlType
            End Get
        End Property

        Public ReadOnly Property Controls() As List(Of QDVMenus_Control)
            Get
                Return _Controls
            End Get
        End Property

#End Region

    End Class

#End Region

#Region "Variables/Properties"

    Public ReadOnly Property Controls() As List(Of QDVMenus_Control)
        Get
            Return _Controls
        End Get
    End Property

    Private _Controls As List(Of QDVMenus_Control)

#End Region

#Region "constructor, initializer, disposer"

    Public Sub New()

        Try
            Dim imll As List(Of QDAPI.QDVMenus_APIControl) = Nothing
            ' If this call throws, _Controls stays Nothing. If it returns Nothing, the For Each
            ' throws after _Controls is set, and the result is an empty list.
            imll = QDAPI.Common.SingleAPI._InterfaceMDIForm.GetImageOfControlsForAPI
            _Controls = New List(Of QDVMenus_Control)
            Dim ims_c As QDVMenus_Control
            'Fill the collection.
            For Each imip As QDAPI.QDVMenus_APIControl In imll
                ims_c = New QDVMenus_Control
                ims_c._Name = imip.Name
                ims_c._Text = imip.Text
                ' Removes every occurrence of the namespace prefix, not just a leading one; for
                ' example "Elegant.Ui.Button" becomes "Button".
                ims_c._Type = imip.Type.Replace("Elegant.Ui.", "")
                ims_c._ParentControlName = imip.ParentControlName
                ims_c._ParentControlText = imip.ParentControlText
                ims_c._ParentControlType = imip.ParentControlType

                ' Children are filled in before the node is added, so a failure partway down
                ' leaves this node out but keeps the siblings already added.
                Call RecurseInMenuControls(imip, ims_c)
                _Controls.Add(ims_c)
            Next
        Catch ex As Exception
            ErrorHandling.SetGlobalErrorMessageIfEmpty("Create QDVMenus Class", ex.Message, -1)
        End Try

    End Sub

#End Region

#Region "private sub"
    Private Sub RecurseInMenuControls(ByRef ParentControl As QDAPI.QDVMenus_APIControl, ByRef TargetControl As QDVMenus_Control)
        ' Always allocates a new list, so a control with no children gets an empty list rather
        ' than Nothing.
        TargetControl._Controls = New List(Of QDVMenus_Control)
        Dim cMenu As QDVMenus_Control
        Dim cMenu_AC As QDAPI.QDVMenus_APIControl
        For Each cMenu_AC In ParentControl.Controls
            cMenu = New QDVMenus_Control
            cMenu._Name = cMenu_AC.Name
            cMenu._Text = cMenu_AC.Text
            cMenu._Type = cMenu_AC.Type.Replace("Elegant.Ui.", "")
            cMenu._ParentControlName = cMenu_AC.ParentControlName
            cMenu._ParentControlText = cMenu_AC.ParentControlText
            cMenu._ParentControlType = cMenu_AC.ParentControlType

            ' The recursion goes as deep as the menu tree, copying each subtree fully before the
            ' node joins its parent's list.
            Call RecurseInMenuControls(cMenu_AC, cMenu)
            TargetControl._Controls.Add(cMenu)
        Next

    End Sub

#End Region

End Class
