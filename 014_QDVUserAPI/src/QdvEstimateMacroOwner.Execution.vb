' Supplies the estimate-specific parts of a macro owner: the code transformation applied to wrong
' legacy macros, the VB and C# startup templates offered for new macros, the object passed to
' macros, and diagnostic values read after a run. The legacy transformation is built lazily into a
' composite and then reused for the rest of the owner's life. Both templates go through
' EscapeStartupCodeStringForFormat on every read, so the stored strings stay unescaped. Object and
' the field and global-variable counters and anomalies all read one apiEstimate, while the user ID
' comes from underlyingEstimate's profile.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports Ixdaza.UserApi
Imports QDAPI
Imports Ixdaza.Macro

Partial Friend Class QdvEstimateMacroOwner
    Inherits MacroOwnerBase

    ''' <summary>
    ''' Built once per owner on first use; the two legacy transformations are added in this order.
    ''' </summary>
    Protected Overrides ReadOnly Property TransformationForWrongLegacyMacro As MacroCodeTransformation
        Get
            ' A Nothing backing field is the only trigger for building, so the composite is
            ' created on the first read and every later read returns that same instance with its
            ' list already filled.
            If _TransformationForWrongLegacyMacro Is Nothing Then
                ' The composite starts empty; the two Add calls below fill its Transformations
                ' list.
                _TransformationForWrongLegacyMacro = New CompositeMacroCodeTransformation()

                ' One variable typed as the base MacroCodeTransformation holds each transformation
                ' in turn, since the composite's list only needs that base type.
                Dim transformation As MacroCodeTransformation = New EstimateLegacyMacroCodeTransformation()
                _TransformationForWrongLegacyMacro.Transformations.Add(transformation)
                ' Being added second puts this transformation after
                ' EstimateLegacyMacroCodeTransformation in the composite's list.
                transformation = New EstimateLegacyMacroCodeTransformation2()
                _TransformationForWrongLegacyMacro.Transformations.Add(transformation)
            End If

            ' This returns the composite as its MacroCodeTransformation base type, which the
            ' override's signature requires.
            Return _TransformationForWrongLegacyMacro
        End Get
    End Property
    ''' <summary>
    ''' The field stays Nothing until the property is first read, and nothing in this file resets
    ''' it.
    ''' </summary>
    Private _TransformationForWrongLegacyMacro As CompositeMacroCodeTransformation = Nothing

#Region "Code elements"

    ''' <summary>
    ''' Escaping runs on each read and returns a new string, so the stored template is never changed
    ''' and repeated reads give the same result.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultStartupCodeVb As String
        Get
            ' The template holds {0} where the class name goes; the returned text has first gone
            ' through EscapeStartupCodeStringForFormat.
            Return EscapeStartupCodeStringForFormat(_DefaultStartupCodeVb)
        End Get
    End Property
    ''' <summary>
    ''' The namespace QDV_Macro, the class Startup and the EntryMethod signature must match what the
    ''' runner looks up ("QDV_Macro.Startup", "EntryMethod") and the non-legacy signature passed to
    ''' the compiler.
    ''' </summary>
    Private ReadOnly _DefaultStartupCodeVb As String =
        "Imports System" & vbCrLf &
        "Imports System.IO" & vbCrLf &
        "Imports System.Windows.Forms" & vbCrLf &
        "Imports System.Collections.Generic" & vbCrLf &
        "Imports Microsoft.VisualBasic" & vbCrLf &
        "Imports SpreadsheetGear" & vbCrLf &
        "Imports SpreadsheetGear.Advanced.Cells" & vbCrLf &
        "Imports Qdv.CommonApi" & vbCrLf &
        "Imports Ixdaza.UserApi" & vbCrLf &
        vbCrLf &
        "'YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf &
        "Namespace QDV_Macro" & vbCrLf &
        vbCrLf &
        vbTab & "' DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf &
        vbTab & "' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
        vbTab & "' Es is the calling estimate. When the macro is not attached to an estimate, Es is set to Nothing" & vbCrLf &
        vbTab & "Public Class {0}" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & "' DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf &
        vbTab & vbTab & "' YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
        vbTab & vbTab & "' If you want your macro to be compatible with older versions – before 7.12.445," & vbCrLf &
        vbTab & vbTab & "' you can switch to the legacy API format by removing all occurrences of the 'Ixdaza.UserApi' text in the macro" & vbCrLf &
        vbTab & vbTab & "' and by replacing the signature with this one:" & vbCrLf &
        vbTab & vbTab & "' Public Shared Sub EntryMethod(ByRef Es As QDVUserAPI.QDVEstimate, ByRef Context as QDVUserAPI.QDVAPIFunctions.CallingContext)" & vbCrLf &
        vbTab & vbTab & "Public Shared Sub EntryMethod(ByVal Es As Ixdaza.UserApi.IEstimate, ByVal Context As Ixdaza.UserApi.ICallingContext)" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "Try 'This is recommended to catch all errors to deliver proper error messages" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "'This is the entry point of your macro" & vbCrLf &
        vbTab & vbTab & vbTab & "'You can add your code here below..." & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"")" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "Catch GeneralError As Exception 'Catches all error to get proper message" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error)" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "Context.MustCancel = True 'Cancel the event if it is called through an event" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "End Try" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & "End Sub" & vbCrLf &
        vbCrLf &
        vbTab & "End Class" & vbCrLf &
        vbCrLf &
        "End Namespace" & vbCrLf

    ''' <summary>
    ''' Like the VB property, this escapes the stored C# template on each read and leaves the field
    ''' unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultStartupCodeCsharp As String
        Get
            ' The C# template also contains literal braces, which String.Format would otherwise
            ' read as placeholders next to {0}.
            Return EscapeStartupCodeStringForFormat(_DefaultStartupCodeCsharp)
        End Get
    End Property
    ''' <summary>
    ''' The class line "public class {0} {" puts the only placeholder right next to a literal brace,
    ''' and every other brace in this text is literal. EntryMethod carries [STAThread] and takes its
    ''' two parameters by value, while the legacy form shown in the template comments passes them by
    ''' ref. The catch block sets context.MustCancel to true after showing the error message.
    ''' </summary>
    Private ReadOnly _DefaultStartupCodeCsharp As String =
        "using System;" & vbCrLf &
        "using System.Collections.Generic;" & vbCrLf &
        "using System.Text;" & vbCrLf &
        "using System.Windows.Forms;" & vbCrLf &
        "using Qdv.CommonApi;" & vbCrLf &
        "using Ixdaza.UserApi;" & vbCrLf &
        vbCrLf &
        "// YOU MUST KEEP QDV_Macro AS NAMESPACE'S NAME" & vbCrLf &
        "namespace QDV_Macro" & vbCrLf &
        vbTab & "{" & vbCrLf &
        vbTab & "// DO NOT REMOVE OR CHANGE THE NAME OF THE Startup CLASS" & vbCrLf &
        vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
        vbTab & "//es is the calling estimate. When the macro is not attached to an estimate, es is null" & vbCrLf &
        vbTab & "public class {0} {" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & "// DO NOT REMOVE OR CHANGE THE SIGNATURE OF THE EntryMethod METHOD" & vbCrLf &
        vbTab & vbTab & "// YOUR MACRO WILL NOT RUN IF REMOVED OR CHANGED" & vbCrLf &
        vbTab & vbTab & "// If you want your macro to be compatible with older versions – before 7.12.445," & vbCrLf &
        vbTab & vbTab & "// you can switch to the legacy API format by removing all occurrences of the 'Ixdaza.UserApi' text in the macro" & vbCrLf &
        vbTab & vbTab & "// and by replacing the signature with this one:" & vbCrLf &
        vbTab & vbTab & "// public static void EntryMethod(ref QDVUserAPI.QDVEstimate es, ref QDVUserAPI.QDVAPIFunctions.CallingContext context)" & vbCrLf &
        vbTab & vbTab & "[STAThread]" & vbCrLf &
        vbTab & vbTab & "public static void EntryMethod(Ixdaza.UserApi.IEstimate es, Ixdaza.UserApi.ICallingContext context)" & vbCrLf &
        vbTab & vbTab & "{" & vbCrLf &
        vbTab & vbTab & vbTab & "try {" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "//Above Try statement is recommended to catch all errors to deliver proper error messages" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "// This is the entry point of your macro" & vbCrLf &
        vbTab & vbTab & vbTab & "// You can add your code here below..." & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "MessageBox.Show(""Hello World!"");" & vbCrLf &
        vbCrLf &
        vbTab & vbTab & vbTab & "}" & vbCrLf &
        vbTab & vbTab & vbTab & "catch (Exception GeneralError) {" & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "// Catches all error to get proper message" & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "MessageBox.Show(GeneralError.Message, ""Error!"", MessageBoxButtons.OK, MessageBoxIcon.Error);" & vbCrLf &
        vbTab & vbTab & vbTab & vbTab & "context.MustCancel = true;" & vbCrLf &
        vbTab & vbTab & vbTab & "}" & vbCrLf &
        vbTab & vbTab & "}" & vbCrLf &
        vbTab & "}" & vbCrLf &
        "}" & vbCrLf

    ''' <summary>
    ''' The API estimate handed to macros as Es.
    ''' </summary>
    Public Overrides ReadOnly Property [Object] As Object
        Get
            ' This returns the same apiEstimate instance that ChangedFieldsCount,
            ' ChangedGlobalVariablesCount and Anomalies query, so those diagnostics describe the
            ' state of this very object.
            Return apiEstimate
        End Get
    End Property

#End Region

#Region "Diagnostic info"
    ''' <summary>
    ''' ResetCounterDataWritten runs before each normal run of this estimate's own macros and in
    ''' generated mini-macro code, so these counts cover the latest run.
    ''' </summary>
    Public Overrides ReadOnly Property ChangedFieldsCount As Integer
        Get
            ' There is no caching here: each read asks apiEstimate for its current count of
            ' written fields.
            Return apiEstimate.GetCounterFieldsWritten
        End Get
    End Property
    ''' <summary>
    ''' Global variable writes are counted apart from field writes, so a run can raise one count
    ''' without raising the other.
    ''' </summary>
    Public Overrides ReadOnly Property ChangedGlobalVariablesCount As Integer
        Get
            ' Each read queries apiEstimate again, so the value can change between reads during a
            ' run.
            Return apiEstimate.GetCounterGLVWritten
        End Get
    End Property
    ''' <summary>
    ''' Anomalies are exposed as a dictionary from string keys to string values, exactly as
    ''' apiEstimate's list supplies them.
    ''' </summary>
    Public Overrides ReadOnly Property Anomalies As Dictionary(Of String, String)
        Get
            ' This hands back whatever dictionary GetAnomalyList returns, without filtering or
            ' merging it.
            Return apiEstimate.GetAnomalyList
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other diagnostics, the user ID does not come from apiEstimate.
    ''' </summary>
    Public Overrides ReadOnly Property UserID As String
        Get
            ' The ID is read through underlyingEstimate's UserProfile, so it follows the profile
            ' attached to that estimate at the time of the read.
            Return underlyingEstimate.UserProfile.ProfileID
        End Get
    End Property
#End Region

End Class
