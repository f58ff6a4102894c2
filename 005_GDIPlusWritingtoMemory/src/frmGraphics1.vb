Option Strict Off
Option Explicit On
''' <summary>
''' Draws the typed text in black Arial 16 over a white box into an in-memory bitmap, which either
''' picture box can then show. Create Text must run first, since it fills the shared bitmap and size
''' fields and only then enables the two show buttons.
''' </summary>
Public Class frmGraphics1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim drawBrush As New SolidBrush(Color.Black)
    Dim fillBrush As New SolidBrush(Color.White)
    Dim drawFont As New Font("Arial", 16)
    Dim iX As Integer
    Dim iY As Integer
    Dim MySize As SizeF
    Dim ImageFortext As Bitmap

    Private Sub cmdCreateText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCreateText.Click
        ' Every click replaces the bitmap with a new one, so earlier text is dropped. Graphics can
        ' draw only on a bitmap whose pixels are not indexed. The text goes at the X and Y offsets
        ' typed; Val reads one that is no number as 0.
        iX = Val(txtX.Text)
        iY = Val(txtY.Text)
        ImageFortext = New Bitmap(773, 1060, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        Dim grfxBitmap As Graphics = Graphics.FromImage(ImageFortext)
        MySize = grfxBitmap.MeasureString(txtGraphicText.Text, drawFont)
        ' Option Strict Off rounds the Single size to Integer here, e.g. 150.6 by 25.2 gives 151
        ' by 25.
        grfxBitmap.FillRectangle(fillBrush, New Rectangle(iX, iY, MySize.Width, MySize.Height))
        grfxBitmap.DrawString(txtGraphicText.Text, drawFont, drawBrush, iX, iY)
        grfxBitmap.DrawImage(ImageFortext, New Point(0, 0))
        grfxBitmap.Dispose()
        cmdShowText.Enabled = True
        cmdShowText2.Enabled = True
    End Sub

    Private Sub cmdShowText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowText.Click
        With picMyText
            .SuspendLayout()
            .Image = ImageFortext
            ' The box size is the measured text plus the offset, rounded to Integer the same way.
            .Size = New Size(MySize.Width + iX, MySize.Height + iY)
            .ResumeLayout()
        End With
    End Sub

    Private Sub cmdShowText2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowText2.Click
        With picMyText2
            .SuspendLayout()
            .Image = ImageFortext
            .Size = New Size(MySize.Width + iX, MySize.Height + iY)
            .ResumeLayout()
        End With
    End Sub

End Class
