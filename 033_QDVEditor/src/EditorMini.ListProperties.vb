' Exposes the editor form's field list, global variables and anomalies as properties, and declares
' its tree view, split container, line shapes and editor object. Assigning FieldList or
' GlobalVariables stores the dictionary in a backing field and then calls a loader, so the loader
' sees the new value. Reading any of the three properties returns the stored dictionary as is.
Imports Ixdaza.CommonApi
Imports Ixdaza
Imports QdvEditorLib

Partial Public Class EditorMini
    Inherits Form

    Public WithEvents TreeView2 As TreeView
    Public WithEvents SplitContainer1 As SplitContainer
    Private WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape1 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer5 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape5 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer6 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape7 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape4 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents LineShape6 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape3 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer7 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape8 As Microsoft.VisualBasic.PowerPacks.LineShape
    Private WithEvents ShapeContainer8 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Private WithEvents LineShape9 As Microsoft.VisualBasic.PowerPacks.LineShape
    ''' <summary>
    ''' Created when the form instance is constructed; WithEvents lets methods handle its events
    ''' through Handles clauses.
    ''' </summary>
    Private WithEvents edit As IQdvEdit = New QdvEdit()

    Private ReadOnly Property QdvTempDirectory As String
        Get
            ' Delegates on each read, so the form caches no path of its own.
            Return API_Common.GeneralTempDirectory
        End Get
    End Property

    ''' <summary>
    ''' Initialize fields list
    ''' </summary>
    ''' <param name="value">Fields list dictionary</param>
    ''' <value>Fields list dictionary</value>
    ''' <returns>Fields list dictionary</returns>
    Public Property FieldList As Dictionary(Of String, QDVUserAPI.MiniMacroPreprocessor.FieldAssociatedType)
        Get
            Return _FieldsList
        End Get
        Set(value As Dictionary(Of String, QDVUserAPI.MiniMacroPreprocessor.FieldAssociatedType))
            ' The field is assigned first so that LoadFields, which takes no argument, works on
            ' the new dictionary rather than the previous one.
            _FieldsList = value
            LoadFields()
        End Set
    End Property

    ''' <summary>
    ''' Initialize global variables list
    ''' </summary>
    ''' <param name="value">Global variables list dictionary</param>
    ''' <value>Global variables list dictionary</value>
    ''' <returns>Global variables list dictionary</returns>
    Public Property GlobalVariables As Dictionary(Of String, QDVUserAPI.GlobalVariableInfo)
        Get
            Return _GlobalVariables
        End Get
        Set(value As Dictionary(Of String, QDVUserAPI.GlobalVariableInfo))
            ' Same store-then-refresh order as FieldList, so assigning the same dictionary again
            ' still reruns FillListGlobalVariables.
            _GlobalVariables = value
            FillListGlobalVariables()
        End Set
    End Property

    Public ReadOnly Property AnomalyList As Dictionary(Of String, String)
        Get
            ' There is no setter, but the returned dictionary is the Anomalies object itself, so
            ' callers can still change its entries.
            Return Anomalies
        End Get
    End Property

End Class
