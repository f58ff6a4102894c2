''' <summary>
''' Draws the two holes on each paint: one through System.Drawing, one through the gdi32 calls on
''' the paint's device context.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

    Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Private Sub Form1_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Dim frameworkHole As New GraphicHoleFramework(50, 16)
        frameworkHole.pCenter = New Point(70, 80)
        frameworkHole.Draw(e.Graphics)

        Dim apiHole As New GraphicHoleAPI(50, 16)
        apiHole.pCenter = New Point(190, 80)
        Dim hdc As IntPtr = e.Graphics.GetHdc()
        apiHole.Draw(hdc)
        e.Graphics.ReleaseHdc(hdc)
    End Sub

End Class
