Public Class Compass
    ''' <summary>
    ''' Redrawn from m_CleanBmp each time the bearing changes, so only the current needle is ever on
    ''' it.
    ''' </summary>
    Dim m_Bmp As Bitmap      'whatll be the working instance
    Dim m_CleanBmp As Bitmap 'unaltered instance
    Dim m_Bearing As Integer
    Dim m_Dir As String  'direction text
    Dim m_BFile As String 'name of the bmp file
    Public Property BmpFile() As String
        Get
            Return m_BFile
        End Get
        Set(ByVal newVal As String)
            m_BFile = newVal
            Try
                ' A failed load is swallowed and m_CleanBmp keeps its previous value; if that is
                ' still Nothing, PlotCourse fails inside its own Try and draws nothing.
                m_CleanBmp = New Bitmap(m_BFile) 'create appropriate instance
            Catch ex As Exception

            End Try

        End Set
    End Property
    Public ReadOnly Property Bitmap() As Bitmap
        Get
            Return m_Bmp
        End Get
    End Property
    Public Property Bearing() As Integer
        Get
            Return m_Bearing
        End Get
        Set(ByVal newVal As Integer)
            m_Bearing = newVal
            ' Draws a 40-pixel needle from the centre point (50, 50), so the image must reach at
            ' least pixel 90 each way or SetPixel throws and the drawing stops part way.
            PlotCourse(40)
            UpdateDir()
        End Set
    End Property
    Public ReadOnly Property Dir() As String
        Get
            Return m_Dir
        End Get
    End Property
    Public Sub PlotCourse(ByVal elevation As Double)
        Try
            If IsNothing(m_Bmp) Then
                m_Bmp = New Bitmap(m_CleanBmp) 'create working instance
            Else
                m_Bmp.Dispose()
                m_Bmp = New Bitmap(m_CleanBmp) 'create working instance
            End If
            Dim dtemp As Integer

            ' Subtracting 90 puts bearing 0 straight up: -90 gives cos 0 and sin -1, so the tip
            ' lands at (50, 10), since bitmap y grows downward; bearing 90 gives 0 and points
            ' right.
            dtemp = (m_Bearing - 90) Mod 360  'rotate the plotting angle

            Dim x As Double
            Dim y As Double
            ' CDeg multiplies by pi/180, turning the degree angle into the radians Math.Cos and
            ' Math.Sin expect.
            x = elevation * Math.Cos(CDeg(dtemp))
            y = elevation * Math.Sin(CDeg(dtemp))
            Bitmap.SetPixel(CInt(50 + x), CInt(50 + y), Color.Black)
            Dim step_i As Integer
            ' Twenty evenly spaced points from near the centre out to the tip form the line; step
            ' 20 lands on the tip already set above.
            For step_i = 1 To 20
                Dim pctelevation As Double
                Dim x2 As Double
                Dim y2 As Double
                pctelevation = elevation * step_i / 20
                x2 = pctelevation * Math.Cos(CDeg(dtemp))
                y2 = pctelevation * Math.Sin(CDeg(dtemp))
                Bitmap.SetPixel(CInt(50 + x2), CInt(50 + y2), Color.Black)
            Next

        Catch ex As Exception
            Dim dum As Object = ex
        End Try
    End Sub
    Public Sub New()
        BmpFile = "compass.bmp"
    End Sub
    Public Function CDeg(ByVal degrees As Double) As Double
        CDeg = (degrees * System.Math.PI) / 180
    End Function
    Public Sub UpdateDir()
        Try
            m_Dir = "--"
            ' Each 45-degree band is centred on its direction, e.g. bearing 30 gives NE and 350
            ' gives N; anything outside 0 to 360 keeps --.
            If (Bearing >= 0 And Bearing <= 22) Or (Bearing > 337 And Bearing <= 360) Then m_Dir = "N"
            If Bearing > 22 And Bearing <= 67 Then m_Dir = "NE"
            If Bearing > 67 And Bearing <= 112 Then m_Dir = "E"
            If Bearing > 112 And Bearing <= 157 Then m_Dir = "SE"
            If Bearing > 157 And Bearing <= 202 Then m_Dir = "S"
            If Bearing > 202 And Bearing <= 247 Then m_Dir = "SW"
            If Bearing > 247 And Bearing <= 292 Then m_Dir = "W"
            If Bearing > 292 And Bearing <= 337 Then m_Dir = "NW"
        Catch ex As Exception
            m_Dir = "--"
        End Try
    End Sub
End Class
