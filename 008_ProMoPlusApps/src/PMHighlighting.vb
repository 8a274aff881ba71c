''' <summary>
''' Holds one highlighting rule: a column name, an operator, one or two comparison values, and the
''' background and foreground colors to apply.
''' </summary>
Public Class PMHighlighting

#Region "Fields"
  Public ColumnName As String
  Public RuleOperator As String
  Public Value As Object
  Public ValueTo As Object
  Public BackColor As Color
  Public ForeColor As Color
#End Region

#Region "Constructors"
  Public Sub New(ByVal name As String,
                 ByVal oper As String,
                 ByVal value As Object,
                 ByVal valueTo As Object,
                 ByVal backColor As Color,
                 ByVal foreColor As Color)
    ' Brackets are removed and the name lower-cased, so "[Price]" and "price" both give "price"; a
    ' Nothing name throws here.
    Me.ColumnName = name.Replace("[", "").Replace("]", "").ToLower
    Me.RuleOperator = oper
    Me.Value = value
    Me.ValueTo = valueTo
    Me.BackColor = backColor
    Me.ForeColor = foreColor
  End Sub
#End Region
End Class
