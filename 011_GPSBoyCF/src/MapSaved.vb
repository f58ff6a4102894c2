''' <summary>
''' Replays a recorded GPS file over a map. On load the form creates a GPS and a Map, shows the map
''' bitmap and its centre coordinates, and switches the GPS to emulation. Replay opens a
''' StreamReader on the path in the text box and starts the timer. Each tick passes one file line to
''' the GPS, repaints the picture box so the Paint handler plots the position, then shows the new
''' latitude and longitude. Move Map asks the Map for a new image centred on the last position, and
''' "..." picks the file.
''' </summary>
Public Class MapSaved

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private fEmulate As System.IO.StreamReader
    Private PlotGPS As GPS
    Private m_Map As Map
    Private m_FName As String
    Private m_PlotMode As Boolean

    Private Sub MapSaved_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PlotGPS = New GPS
        m_Map = New Map
        Me.picMap.Image = m_Map.Bitmap
        Me.lblLat.Text = m_Map.centerlat
        Me.lblLong.Text = m_Map.centerlong
        PlotGPS.Emulate = True
        m_PlotMode = False
    End Sub

    Private Sub btnPlot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        m_Map.Plot(CDbl(Me.lblLat.Text), CDbl(Me.lblLong.Text))
        Me.picMap.Image = m_Map.Bitmap
        picMap.Refresh()
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' ReadLine strips the line terminator, so CRLF is added back before each line is handed to
        ' the GPS. At the end of the file the replay stops, as Stop does.
        If PlotGPS.Emulate Then
            If fEmulate.Peek() < 0 Then
                btnRead_Click(btnRead, EventArgs.Empty)
                Exit Sub
            End If
            PlotGPS.Input = fEmulate.ReadLine & vbCrLf
        End If
        ' Refresh repaints at once, so m_PlotMode is True only during this tick's repaint; any
        ' other repaint leaves the plot alone.
        m_PlotMode = True
        Me.picMap.Refresh()
        m_PlotMode = False
        Me.lblLat.Text = PlotGPS.Lat
        Me.lblLong.Text = PlotGPS.Lng

    End Sub

    Private Sub btnRead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRead.Click
        ' The button caption is the only record of whether a replay is running.
        If btnRead.Text = "Stop" Then
            btnRead.Text = "Replay:"
            Timer1.Enabled = False
            PlotGPS.CloseGPS()
            If Not fEmulate Is Nothing Then fEmulate.Close()
        Else
            ' The reader is opened first; a file that cannot be opened is named in a message and
            ' nothing starts. The timer starts only if StartGPS returns True, but the caption
            ' still changes to Stop.
            If PlotGPS.Emulate Then
                m_FName = txtReplay.Text

                Try
                    fEmulate = New System.IO.StreamReader(m_FName)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Exit Sub
                End Try
            End If
            If PlotGPS.StartGPS Then Timer1.Enabled = True
            btnRead.Text = "Stop"
        End If

    End Sub

    Private Sub btnUpdateMap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateMap.Click
        m_Map.GetNewMap(PlotGPS.Lat, PlotGPS.Lng)
        Me.picMap.Image = m_Map.Bitmap
        picMap.Refresh()

    End Sub

    Private Sub btnFDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFDialog.Click
        Try
            dlgOpenSaved.InitialDirectory = "\"
            dlgOpenSaved.Filter = "GPS Files (*.gps)|*.gps|" & _
                "All Files (*.*)|*.*"
            ' A cancelled dialog leaves the path as it was.
            If dlgOpenSaved.ShowDialog() = DialogResult.OK Then
                m_FName = dlgOpenSaved.FileName
                txtReplay.Text = m_FName
            End If
        Catch ex As Exception

        End Try
        ' Brings the form back in front after the dialog closes, including when an exception was
        ' swallowed.
        BringToFront()
    End Sub

    Private Sub picMap_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picMap.Paint
        If m_PlotMode = True Then m_Map.Plot(PlotGPS.Lat, PlotGPS.Lng)
    End Sub
End Class
