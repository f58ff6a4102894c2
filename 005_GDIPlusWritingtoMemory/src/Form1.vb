Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entry point that runs Form1 as the main window on a single-threaded apartment thread, which
    ''' Windows Forms needs.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form1)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub cmdGradient_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Each click builds a fresh dialog, and ShowDialog blocks here until it closes, so no state
    ''' carries from one opening to the next.
    ''' </summary>
    Private Sub cmdMemGraphicOne_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMemGraphicOne.Click
        Dim MyfrmGraphics1 As New frmGraphics1
        MyfrmGraphics1.ShowDialog()
        MyfrmGraphics1.Dispose()

    End Sub

    Private Sub cmdTextFromDB_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTextFromDB.Click
        Dim myfrmGraphicsStringFromDB As New frmGraphicsStringFromDB
        myfrmGraphicsStringFromDB.ShowDialog()
        myfrmGraphicsStringFromDB.Dispose()
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the other buttons and opens the second database text sample.
    ''' </summary>
    Private Sub cmdDBText2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDBText2.Click
        Dim myfrmGraphicsStringFromDB2 As New frmGraphicsStringFromDB2
        myfrmGraphicsStringFromDB2.ShowDialog()
        myfrmGraphicsStringFromDB2.Dispose()
    End Sub

End Class
