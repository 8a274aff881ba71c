' Declares the form's context menu, error list view, three column headers and scope tree as
' WithEvents fields, so methods of the class can handle their events.
Option Explicit On
Imports Ixdaza.Macro
Imports Ixdaza
Imports QDVUserAPI
Imports System
Imports System.Windows.Forms
Imports QDV_FormEditorLoader.FormEditorLoader
Imports Veldevik.Syntax.Parsers.Roslyn
Imports Veldevik.Syntax
Imports Veldevik.Editor
Imports Veldevik.Syntax.Parsers.Advanced
Imports Microsoft.CodeAnalysis
Imports LorsaTro.Common
Imports QDV_FormEditorHost
Imports Ixdaza.UserApi
Imports QDV_FormEditorToolbox
Imports System.CodeDom.Compiler
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.PowerPacks
Imports Elegant.Ui
Imports System.Data.Common
Imports Veldevik.Editor.Printing
Imports System.Windows.Forms.Design
Imports Veldevik.Editor.TextCore
Imports Veldevik.Scripter
Imports Veldevik.Scripter.Compiler
Imports Veldevik.Scripter.Console

Partial Public Class EditorMini
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Assigning a new control to a WithEvents field detaches Handles-bound handlers from the old
    ''' one and attaches them to the new one.
    ''' </summary>
    Private WithEvents cmEditors As System.Windows.Forms.ContextMenuStrip
    Private WithEvents lvErrors As System.Windows.Forms.ListView
    Private WithEvents columnHeader1 As System.Windows.Forms.ColumnHeader
    Private WithEvents columnHeader2 As System.Windows.Forms.ColumnHeader
    Private WithEvents columnHeader3 As System.Windows.Forms.ColumnHeader
    ''' <summary>
    ''' Public, unlike the other controls, so code outside the form can reach the scope tree.
    ''' </summary>
    Public WithEvents trScope As TreeView
End Class
