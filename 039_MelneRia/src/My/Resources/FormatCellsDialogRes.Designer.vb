Namespace My.Resources

    ''' <summary>
    ''' The resources of the Format Cells dialog (FormatCellsDialogRes.resx): the captions of its pages, read by
    ''' name here or through Utility.GetFORMATCELLS_ResString.
    ''' </summary>
    Friend Class FormatCellsDialogRes

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("MelneRia.FormatCellsDialogRes", GetType(FormatCellsDialogRes).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_ALIGNMENT_HORIZONTAL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_ALIGNMENT_HORIZONTAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_ALIGNMENT_VERTICAL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_ALIGNMENT_VERTICAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_ON_DEGREES() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_ON_DEGREES", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_ORIENTATION() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_ORIENTATION", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_RIGHTTOLEFT_TEXTDIR() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_RIGHTTOLEFT_TEXTDIR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_TEXTALIGNMENT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_TEXTALIGNMENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_TEXTCONTROL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_TEXTCONTROL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_TEXTCONTROL_MERGECELLS() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_TEXTCONTROL_MERGECELLS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_TEXTCONTROL_SHRINKTOFIT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_TEXTCONTROL_SHRINKTOFIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AL_TEXTCONTROL_WRAPTEXT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AL_TEXTCONTROL_WRAPTEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_CENTER() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_CENTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_CENTER_ACROSS_SEL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_CENTER_ACROSS_SEL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_DISTRIBUTED() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_DISTRIBUTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_FILL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_FILL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_GENERAL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_GENERAL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_JUSTIFY() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_JUSTIFY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_LEFT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_LEFT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_HL_RIGHT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_HL_RIGHT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_VL_BOTTOM() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_VL_BOTTOM", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_VL_CENTER() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_VL_CENTER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_VL_DISTRIBUTED() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_VL_DISTRIBUTED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_VL_JUSTIFY() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_VL_JUSTIFY", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_AT_VL_TOP() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_AT_VL_TOP", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_BORDER() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_BORDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_COLOR() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_INFO() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_INFO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_LINE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_LINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_PRESETS() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_PRESETS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_PRESETS_INSIDE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_PRESETS_INSIDE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_PRESETS_NONE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_PRESETS_NONE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_PRESETS_OUTLINE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_PRESETS_OUTLINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_BORDER_STYLE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_BORDER_STYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_COLOR_AUTOMATIC() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_COLOR_AUTOMATIC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_COLOR_RECENTCOLORS() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_COLOR_RECENTCOLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_COLOR_STANDARDCOLORS() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_COLOR_STANDARDCOLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FILL_BACKGROUNDCOLOR() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FILL_BACKGROUNDCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FILL_MORECOLORS() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FILL_MORECOLORS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FILL_NOCOLOR() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FILL_NOCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FILL_PATTERNCOLOR() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FILL_PATTERNCOLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FILL_PATTERNSTYLE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FILL_PATTERNSTYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_COLOR() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_COLOR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_EFFECTS() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_EFFECTS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_E_STRIKETHROUGH() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_E_STRIKETHROUGH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_E_SUBSCRIPT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_E_SUBSCRIPT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_E_SUPERSCRIPT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_E_SUPERSCRIPT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_FONT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_FONT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_FONTSTYLE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_FONTSTYLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_NORMALFONT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_NORMALFONT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_PREVIEW() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_PREVIEW", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_SIZE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_SIZE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_UNDERLINE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_UNDERLINE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_UNDERLINE_DOUBLE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_UNDERLINE_DOUBLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_UNDERLINE_DOUBLEACCOUNTING() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_UNDERLINE_DOUBLEACCOUNTING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_UNDERLINE_NONE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_UNDERLINE_NONE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_UNDERLINE_SINGLE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_UNDERLINE_SINGLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FONT_UNDERLINE_SINGLEACCOUNTING() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FONT_UNDERLINE_SINGLEACCOUNTING", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_FORM_TEXT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_FORM_TEXT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_NUMBER_SAMPLE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_NUMBER_SAMPLE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_NUMBER_TYPE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_NUMBER_TYPE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_PROTECTION_HIDDEN() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_PROTECTION_HIDDEN", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_PROTECTION_INFO() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_PROTECTION_INFO", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_PROTECTION_LOCKED() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_PROTECTION_LOCKED", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_ALIGNMENT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_ALIGNMENT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_BORDER() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_BORDER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_DATE() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_DATE", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_FILL() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_FILL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_FONT() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_FONT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_NUMBER() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_NUMBER", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property FORMATCELLS_TAB_PROTECTION() As String
            Get
                Return ResourceManager.GetString("FORMATCELLS_TAB_PROTECTION", resourceCulture)
            End Get
        End Property

    End Class

End Namespace
