Public Class Form1

    ''' <summary>
    ''' Colour of the paint ellipse and of btnDraw's pixel line; blue from load, red after btnWork.
    ''' </summary>
    Private m_color As Color
    ''' <summary>
    ''' Picks what PBox_Paint draws: 1 an ellipse, 2 shifted image copies, else nothing; each paint
    ''' resets it to 0.
    ''' </summary>
    Private m_drawtype As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        m_color = Color.Blue
        m_drawtype = 0
    End Sub

    Private Sub btnWrong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWrong.Click
        Dim gxGraphics As Graphics

        Try
            gxGraphics = PBox.CreateGraphics
            ' Nothing here sets m_drawtype, so PBox_Paint does not redraw this circle on a later
            ' repaint.
            Using pen As New Pen(Color.Blue)
                gxGraphics.DrawEllipse(pen, 0, 0, PBox.Width - 2, PBox.Height - 2)
            End Using
            gxGraphics.Dispose()
        Catch gError As Exception
            MsgBox(gError.Message, MsgBoxStyle.OkOnly, "Error")
        End Try

    End Sub


    Private Sub btnWork_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWork.Click
        m_color = Color.Red
        m_drawtype = 1
        ' Invalidate only queues a repaint; PBox_Paint then draws the red ellipse.
        PBox.Invalidate()
    End Sub

    Private Sub btnBMP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBMP.Click
        Dim bmp As New Bitmap("\Program Files\Grafix-CF\sample.jpg")
        ' The image shown before is released once replaced.
        Dim old As Image = PBox.Image
        PBox.Image = bmp
        If old IsNot Nothing Then old.Dispose()
    End Sub

    Private Sub btnDraw_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDraw.Click
        If PBox.Image Is Nothing Then Exit Sub
        ' Copies the image so its pixels can be set, then assigns the copy back and releases the
        ' image it replaces.
        Dim old As Image = PBox.Image
        Dim bmp As New Bitmap(PBox.Image)
        Dim a As Integer
        ' Sets pixels (a, a) up to the shorter side; a 200 by 150 image gets (1,1) through
        ' (149,149).
        For a = 1 To bmp.Width - 1
            If a < bmp.Height Then
                bmp.SetPixel(a, a, m_color)
            End If
        Next
        PBox.Image = bmp
        old.Dispose()
    End Sub

    Private Sub PBox_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PBox.Paint
        Dim gx As Graphics
        Dim bmp As Bitmap
        Dim a As Integer

        gx = e.Graphics

        Select Case m_drawtype
            Case 1
                Using pen As New Pen(m_color)
                    gx.DrawEllipse(pen, 0, 0, PBox.Width - 2, PBox.Height - 2)
                End Using
            Case 2
                If PBox.Image IsNot Nothing Then
                    bmp = New Bitmap(PBox.Image)
                    For a = 1 To 10
                        ' Ten copies, each 5 pixels lower, from y=5 to y=50.
                        gx.DrawImage(bmp, 0, a * 5)
                        Application.DoEvents()
                    Next
                    bmp.Dispose()
                End If
        End Select

        ' Reset so later repaints, such as after uncovering the box, draw nothing extra.
        m_drawtype = 0

    End Sub

    Private Sub btnMove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMove.Click
        m_drawtype = 2
        ' Mode 2 makes the next paint draw the image copies.
        PBox.Invalidate()
    End Sub

    Private Sub PBox_ParentChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PBox.ParentChanged

    End Sub
End Class
