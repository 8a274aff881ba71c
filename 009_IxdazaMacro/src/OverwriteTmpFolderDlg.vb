''' <summary>
''' Asked before a Visual Studio solution is written into a folder that is not empty: Yes
''' (overwrite) empties the folder and writes the solution anew, No opens the solution already there,
''' Cancel stops.
''' </summary>
Public Class OverwriteTmpFolderDlg

    Private _SolutionFolder As String = ""

    Public Property SolutionFolder As String
        Get
            Return _SolutionFolder
        End Get
        Set(value As String)
            _SolutionFolder = value
            lblMessage.Text = String.Format("The folder {0}{1}{0}already holds files.{0}{0}Overwrite it with a new solution of the macro, or open the solution it holds?", ControlChars.NewLine, value)
        End Set
    End Property

End Class
