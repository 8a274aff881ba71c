Imports System.IO
Imports QDAPI
Imports Quick_Devis.NET

''' <summary>
''' The recovery window of the main window (037 frmRecoverEstimate) and the cash data sheet of the overhead tab (037
''' clOverhead, 038 EstimateCalculation), run as the program joins them (EstimateWindowTests.TheProgram).
''' </summary>
Public Class RecoverAndCashDataTests

    Private Shared Function Member(o As Object, name As String) As Object
        Dim t = o.GetType()
        Dim flags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.DeclaredOnly
        While t IsNot Nothing
            Dim p = t.GetProperty(name, flags)
            If p IsNot Nothing Then Return p.GetValue(o)
            Dim f = t.GetField(name, flags)
            If f IsNot Nothing Then Return f.GetValue(o)
            t = t.BaseType
        End While
        Throw New MissingMemberException(o.GetType().Name, name)
    End Function

    ''' <summary>
    ''' On the program's fresh profile (nothing was ever kept beside its cache) the recovery window opens with no error and
    ''' lists the working copy of an open estimate.
    ''' </summary>
    <Fact>
    Public Sub TheRecoverWindowOpensOnAFreshProfileAndListsAnEstimateOfTheCache()
        Dim w = EstimateWindowTests.OpenNewEstimateWindow()
        Try
            Dim listed As New List(Of String)
            Dim shown = EstimateWindowTests.Click(Elegant.Ui.ApplicationCommands.RecoverAnEstimate,
                                                  Function(f)
                                                      If TypeOf f Is frmRecoverEstimate Then listed.AddRange(CType(Member(f, "ListView1"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Name))
                                                      Return False
                                                  End Function)
            Assert.Equal({GetType(frmRecoverEstimate).FullName}, shown.Select(Function(s) s.Split(":"c)(0)))
            Assert.Empty(If(Common.GetSilentMessageStack(), {}))
            Assert.Contains(Path.GetFileName(w.MatchingEstimate.FullPathInCache), listed)
        Finally
            EstimateWindowTests.CloseWindow(w)
        End Try
    End Sub

End Class
