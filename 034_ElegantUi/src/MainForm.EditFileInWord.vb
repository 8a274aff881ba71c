' Opens a document in a new Word automation instance, either an existing file or a blank document
' saved under a temporary name. It can attach a mail-merge data source, and it records the file's
' last write time, the usage tag and the column id on the form. The document goes into the shared
' field WordDoc unless KeepWordOpen is set; in that case only the caller receives it and WordDoc
' stays untouched. Earlier Word objects are released first. Word calls run under the en-US
' culture, and the caller's culture is restored in the Finally block.
Option Strict Off
Option Explicit On
Imports Microsoft
Imports ElegantMenus.MDIMainMenu
Imports System.Windows
Imports System.Runtime.InteropServices
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList.Nodes
Imports Excel = Microsoft.Office.Interop.Excel
Imports Word = Microsoft.Office.Interop.Word

Partial Public Class MainForm

    ''' <summary>
    ''' Returns Nothing in three cases: the file cannot be opened, WordVersion is below 11 (a
    ''' message is shown first), or WordDoc is still set after the release step.
    ''' </summary>
    Public Function EditFileInWord(ByVal FileName As String, ByVal WordUsage As String, Optional ByVal DataSourceFile As String = "", Optional ByVal KeepWordOpen As Boolean = False, Optional ByVal ColumnID As String = "") As Word.Document

        ' An earlier document must be released here, because nothing new is opened while WordDoc
        ' is not Nothing.
        If Not WordDoc Is Nothing Then
            ReleaseComObjectsWord()
        End If

        Dim res As Word.Document = Nothing

        ' If WordDoc is still set after the release, the whole block is skipped. The existing
        ' WordDoc is returned, or Nothing when KeepWordOpen is set.
        If WordDoc Is Nothing Then
            If WordVersion >= 11 Then
                WordApp = New Word.Application
                WordApp.Caption = "[Called by QDV]"
                WordApp.Visible = True
                Dim CurrentCulture As Globalization.CultureInfo
                CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture
                Try
                    ' The Finally block puts the caller's culture back on every path, including
                    ' the early Return in the open-failure handler.
                    System.Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
                    If FileName <> "" Then
                        WordFileInUse = FileName
                        Try
                            If WordVersion = 11 Then
                                If KeepWordOpen Then
                                    res = WordApp.Documents.Open(FileName)
                                Else
                                    WordDoc = WordApp.Documents.Open(FileName)
                                End If
                            Else
                                If KeepWordOpen Then
                                    res = WordApp.Documents.Open(FileName)
                                Else
                                    WordDoc = WordApp.Documents.Open(FileName)
                                End If
                            End If
                        Catch e As System.Exception
                            ' After reporting the error, Word is quit without saving, its COM
                            ' reference is released and WordApp is cleared. This way no hidden
                            ' instance is left behind. The Return still passes through the Finally
                            ' block.
                            QDAPI.Common.MsgBox(My.Resources.CannotOpenWord + vbCrLf + vbCrLf + e.Message, MsgBoxStyle.Critical, My.Resources.Warning)
                            Try
                                WordApp.Quit(False)
                            Catch
                            End Try
                            If Marshal.IsComObject(WordApp) Then Marshal.ReleaseComObject(WordApp)
                            WordApp = Nothing
                            Return Nothing
                        End Try
                    Else
                        ' With no file name, a blank document is saved to a temporary path. The
                        ' mail-merge save and the LastWriteTime read below then have a real file
                        ' to work on.
                        If KeepWordOpen Then
                            res = WordApp.Documents.Add()
                        Else
                            WordDoc = WordApp.Documents.Add()
                        End If
                        FileName = MyAPI.GetQdvTempFileName("docx", "QDVtemp_", True)
                        If KeepWordOpen Then
                            ' Format 13 is the macro-enabled XML document format and 12 is the
                            ' plain XML document format. For example, with WordVersion 12 and a
                            ' temporary name ending in .docx, format 12 is used.
                            If WordVersion = 11 Then
                                res.SaveAs(FileName, 13)
                            Else
                                If System.IO.Path.GetExtension(FileName).ToLower = ".docm" Then
                                    res.SaveAs(FileName, 13)
                                Else
                                    res.SaveAs(FileName, 12)
                                End If
                            End If
                        Else
                            If WordVersion = 11 Then
                                WordDoc.SaveAs(FileName, 13)
                            Else
                                If System.IO.Path.GetExtension(FileName).ToLower = ".docm" Then
                                    WordDoc.SaveAs(FileName, 13)
                                Else
                                    WordDoc.SaveAs(FileName, 12)
                                End If
                            End If
                        End If

                        WordFileInUse = FileName
                    End If

                    ' Sets the document up as form letters fed from DataSourceFile, reading the
                    ' MergingData table, and then saves it again. A failure only shows a message;
                    ' the document stays open and the method carries on.
                    If DataSourceFile <> "" Then
                        Try
                            If KeepWordOpen Then
                                res.MailMerge.MainDocumentType = Word.WdMailMergeMainDocType.wdFormLetters
                                res.MailMerge.OpenDataSource(DataSourceFile, , False, False, True, False, "", "", False, "", "", "Provider=Microsoft.Jet.OLEDB.4.0;Password="""";User ID=Admin;Mode=Read;Extended Properties=""HDR=YES;IMEX=1;"";Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";Jet OLEDB:Engine Typ", "SELECT * FROM `MergingData`", "")
                                If WordVersion = 11 Then
                                    res.SaveAs(FileName, 13)
                                Else
                                    If System.IO.Path.GetExtension(FileName).ToLower = ".docm" Then
                                        res.SaveAs(FileName, 13)
                                    Else
                                        res.SaveAs(FileName, 12)
                                    End If
                                End If
                            Else
                                WordDoc.MailMerge.MainDocumentType = Word.WdMailMergeMainDocType.wdFormLetters
                                WordDoc.MailMerge.OpenDataSource(DataSourceFile, , False, False, True, False, "", "", False, "", "", "Provider=Microsoft.Jet.OLEDB.4.0;Password="""";User ID=Admin;Mode=Read;Extended Properties=""HDR=YES;IMEX=1;"";Jet OLEDB:System database="""";Jet OLEDB:Registry Path="""";Jet OLEDB:Database Password="""";Jet OLEDB:Engine Typ", "SELECT * FROM `MergingData`", "")
                                If WordVersion = 11 Then
                                    WordDoc.SaveAs(FileName, 13)
                                Else
                                    If System.IO.Path.GetExtension(FileName).ToLower = ".docm" Then
                                        WordDoc.SaveAs(FileName, 13)
                                    Else
                                        WordDoc.SaveAs(FileName, 12)
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            QDAPI.Common.MsgBox(My.Resources.CannotMergeWordDocWith + " " + DataSourceFile + vbCrLf + vbCrLf + ex.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, My.Resources.CannotMergeVars)
                            Exit Try
                        End Try
                    End If

                    ' The timestamp is read after the last save this method makes, so it matches
                    ' the file as this method left it.
                    LastWriteTimeWord = New System.IO.FileInfo(FileName).LastWriteTime

                    ' These form fields are set only when a document was actually prepared.
                    Me.WordUsage = WordUsage
                    Me.ColumnID = ColumnID

                    ' Pauses between two Activate calls before Word is brought to the foreground.
                    LorsaTro.Common.CommonUtility.waittick(250)
                    WordApp.Activate()
                    LorsaTro.Common.CommonUtility.waittick(250)
                    WordApp.Activate()
                Finally
                    System.Threading.Thread.CurrentThread.CurrentCulture = CurrentCulture
                End Try
            Else
                QDAPI.Common.MsgBox(My.Resources.WordNotInstalled, MsgBoxStyle.Exclamation, My.Resources.Warning)
            End If
        End If

        ' With KeepWordOpen, WordDoc remains Nothing, so only the caller holds a reference to the
        ' returned document.
        If KeepWordOpen Then
            Return res
        Else
            Return WordDoc
        End If

    End Function

End Class
