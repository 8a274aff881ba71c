Namespace Ixdaza.CommonApi

    ''' <summary>How a field of a management database is entered in an expandable list (the value of ColumnDefiner.AllowEntry).</summary>
    Public Enum FieldEntryForExpandableList
        NoEntry = 0
        NotEditable = 1
        OnlyEditable = 3
    End Enum

    ''' <summary>The rights of entry of a field (ColumnDefiner.AllowEntryDef), as flags.</summary>
    <Flags>
    Public Enum AllowEntry
        [None] = 0
        Editable = 1
        [ReadOnly] = 2
        [WriteOnly] = 4
    End Enum

    ''' <summary>A field a report asks for (a line of a ".qdvfld" configuration file of an analytic report).</summary>
    <Serializable>
    Public Class FieldForQdvFldConfigFile
        ''' <summary>Where the field comes from (minutes, WBS, global variables, overhead, named ranges).</summary>
        Public Property SourceOfField As TypeOfFldConfig
        ''' <summary>The mnemonic of the field, or the name of the sheet / named range.</summary>
        Public Property FieldMnemonicOrSheetName As String = ""
        ''' <summary>A WBS field given once per level of the WBS (8 columns).</summary>
        Public Property UseEightLevels As Boolean

        Public Sub New()
        End Sub

        Public Sub New(source As TypeOfFldConfig, mnemonicOrSheetName As String, Optional useEightLevels As Boolean = False)
            SourceOfField = source
            FieldMnemonicOrSheetName = If(mnemonicOrSheetName, "")
            Me.UseEightLevels = useEightLevels
        End Sub

        Public Overrides Function ToString() As String
            Return SourceOfField.ToString() & ":" & FieldMnemonicOrSheetName & If(UseEightLevels, ":8", "")
        End Function
    End Class

End Namespace
