Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Threading

''' <summary>
''' Form whose timer shows the worker's counter on the UI thread, while the worker advances that
''' counter on its own thread.
''' </summary>
Public Class Threading

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Shared Sub Main()
        Application.Run(New Threading)
    End Sub

    Private m As Thredd

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Label1.Text = CStr(m.Val)
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Threading_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The designer enables Timer1 with a 2000 ms interval, so it is switched off here
            ' until Go is pressed.
            Timer1.Enabled = False
            m = New Thredd
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        ' The worker reads m_Sleep on every pass, so a new pause takes effect after the current
        ' sleep ends; Go resets it to 1000. A value that is no number, a negative pause or a timer
        ' interval under 1 is not taken.
        Try
            m.Sleep = CType(txtSleep.Text, Integer)
            Timer1.Interval = CType(txtTimer.Text, Integer)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnGo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Try
            Timer1.Enabled = True
            m.Go()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Threading_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Only clears the flag, so the worker stops after its current sleep finishes.
        m.Quit()
    End Sub

End Class


Public Class Thredd

    Private m_Value As Integer
    Private m_Sleep As Integer
    Private m_Running As Boolean

    Private t As Thread

    Public Sub New()
    End Sub

    Public Property [Sleep]() As Integer
        Get
            Return m_Sleep
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then Throw New ArgumentOutOfRangeException("Sleep")
            m_Sleep = Value
        End Set
    End Property

    Public ReadOnly Property Val() As Integer
        Get
            Return m_Value
        End Get
    End Property

    Public Sub Go()
        ' A worker that is already running goes on counting; a second one is not started.
        If m_Running Then Exit Sub
        m_Value = 0
        ' Pause is reset to 1000 on every Go, replacing any value set earlier with Set.
        m_Sleep = 1000
        m_Running = True
        t = New Thread(AddressOf Process)
        t.Start()
    End Sub

    Public Sub Quit()
        m_Running = False
    End Sub

    Private Sub Process()
        ' The flag is checked once per pass, so stopping can take up to one full pause.
        While m_Running
            Try
                m_Value = m_Value + 1
                ' With a 1000 ms pause and a 2000 ms timer, the shown count rises by about two per
                ' tick.
                Thread.Sleep(m_Sleep)
            Catch ex As Exception
            End Try
        End While
    End Sub

End Class
