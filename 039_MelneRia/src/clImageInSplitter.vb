' Places a 16x16 clickable picture on a Splitter and changes its image, visibility and vertical
' position according to whether two panels are shown. Clicks on the picture are forwarded as this
' object's Click event. The constructor sets up the picture and places it once. The owner must
' call one of the positioning methods again after panel visibility or splitter height changes,
' because Top is computed only from the values current at the call.
Imports System.Drawing

Public Class clImageInSplitter

#Region "Members"

    Private WithEvents imageInSplitter As New PictureBox 'image that is actually added to the splitter control
    Private splitter As Splitter 'Splitter to which image is added
    Private panel As Panel
    Private panel2 As Panel
    Private splitterImage1 As Image
    Private splitterImage2 As Image

#End Region

#Region "Events"

    Public Event Click(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Methods"

    Public Sub New(ByVal splitterImage1 As Image, ByVal splitterImage2 As Image, ByVal splitter As Splitter, ByVal panel As Panel, ByVal panel2 As Panel)
        Me.splitter = splitter
        Me.panel = panel
        Me.panel2 = panel2
        Me.splitterImage1 = splitterImage1
        Me.splitterImage2 = splitterImage2
        'set properties of image in splitter
        imageInSplitter.Image = splitterImage1
        imageInSplitter.Parent = splitter
        imageInSplitter.Height = 16
        imageInSplitter.Width = 16
        ' Overrides the resize cursor the picture would otherwise show over the splitter.
        imageInSplitter.Cursor = Cursors.Arrow

        splitter.Width = 18 'increase width of splitter, so image can be rendered in better way
        PositionImagesInSplitters()
    End Sub

    ''' <summary>
    ''' Shows the second image when both panels are visible and hides the picture when only the
    ''' first is visible. Whenever the first panel is hidden it shows the first image. In each shown
    ''' case the picture is lifted 10 pixels above the centre.
    ''' </summary>
    Public Sub PositionImagesInSplitters()
        'rechecking panel visibility, because some panels can be invisible on startup
        If panel.Visible And panel2.Visible = True Then
            ' With a 400-pixel splitter: 400/2 - 16/2 - 10 = 182.
            imageInSplitter.Top = CInt((splitter.Height / 2) - (imageInSplitter.Height / 2) - 10)
            imageInSplitter.Image = splitterImage2
            imageInSplitter.Visible = True
        ElseIf panel.Visible And panel2.Visible = False Then
            imageInSplitter.Visible = False
        Else
            imageInSplitter.Top = CInt((splitter.Height / 2) - (imageInSplitter.Height / 2) - 10)
            imageInSplitter.Image = splitterImage1
            imageInSplitter.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Makes the same image choices as PositionImagesInSplitters. The picture sits 10 pixels below
    ''' centre (208 for a 400-pixel splitter) when both panels are visible or both are hidden. It
    ''' stays 10 pixels above centre only when just the second panel is visible.
    ''' </summary>
    Public Sub PositionImagesInSplitters2()
        'rechecking panel visibility, because some panels can be invisible on startup
        If panel.Visible And panel2.Visible = True Then
            imageInSplitter.Top = CInt((splitter.Height / 2) - (imageInSplitter.Height / 2) + 10)
            imageInSplitter.Image = splitterImage2
            imageInSplitter.Visible = True
        ElseIf panel.Visible And panel2.Visible = False Then
            imageInSplitter.Visible = False
        ElseIf panel.Visible = False And panel2.Visible = True Then
            imageInSplitter.Top = CInt((splitter.Height / 2) - (imageInSplitter.Height / 2) - 10)
            imageInSplitter.Image = splitterImage1
            imageInSplitter.Visible = True
        Else
            imageInSplitter.Top = CInt((splitter.Height / 2) - (imageInSplitter.Height / 2) + 10)
            imageInSplitter.Image = splitterImage1
            imageInSplitter.Visible = True
        End If

    End Sub

    Private Sub imageInSplitter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles imageInSplitter.Click
        ' Sender is the PictureBox, not this object.
        RaiseEvent Click(sender, e)
    End Sub

#End Region

End Class
