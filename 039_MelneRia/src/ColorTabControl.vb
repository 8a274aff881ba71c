Imports System.ComponentModel

''' <summary>
''' Tab control whose tabs are painted in two colour schemes: the selected tab with the active
''' colours and font, the others with the inactive ones. The owner of the control sets DrawMode to
''' OwnerDrawFixed; the tabs are then painted here before the DrawItem event is raised.
''' </summary>
Public Class ColorTabControl
    Inherits TabControl

    Public Property ActiveBGColor As Color = Color.White
    Public Property ActiveFGColor As Color = Color.RoyalBlue
    Public Property ActiveTabFontStyle As Font
    Public Property InactiveBGColor As Color = Color.RoyalBlue
    Public Property InactiveFGColor As Color = Color.White
    Public Property InactiveTabFontStyle As Font

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(container As IContainer)
        Me.New()
        If container IsNot Nothing Then container.Add(Me)
    End Sub

    Protected Overrides Sub OnDrawItem(e As DrawItemEventArgs)
        If e.Index >= 0 AndAlso e.Index < TabPages.Count Then
            Dim isActive As Boolean = (e.Index = SelectedIndex)
            Dim tabFont As Font = If(isActive, ActiveTabFontStyle, InactiveTabFontStyle)
            If tabFont Is Nothing Then tabFont = Me.Font
            Dim bounds As Rectangle = GetTabRect(e.Index)
            Using background As New SolidBrush(If(isActive, ActiveBGColor, InactiveBGColor))
                e.Graphics.FillRectangle(background, bounds)
            End Using
            TextRenderer.DrawText(e.Graphics, TabPages(e.Index).Text, tabFont, bounds, If(isActive, ActiveFGColor, InactiveFGColor),
                                  TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.SingleLine Or TextFormatFlags.EndEllipsis)
        End If
        MyBase.OnDrawItem(e)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        ' The former and the new selected tab change scheme.
        Invalidate()
        MyBase.OnSelectedIndexChanged(e)
    End Sub

End Class
