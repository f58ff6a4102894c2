' Exercises one feature of each sample program through its own forms and classes: buttons are
' clicked through Member and PerformClick, and pixels, labels and private fields are read back.
' Services a test needs are started first through the helpers and killed in Finally. Paint
' handlers are called through Invoke with a Graphics over an off-screen Bitmap, so what they draw
' can be read pixel by pixel.
Imports System.IO

''' <summary>
''' One job each of 001_GrafixCF, 002_ThreadsCF, 005_GDIPlusWritingtoMemory, 006_ConnectCF,
''' 007_CommCF, 012_MoreGDI, 013_ChartDemoVB and 018_GetMap, through the parts' own classes.
''' </summary>
<TestFixture>
Public Class PartsTests

    <Test>
    Public Sub EllipseAndDiagonalAreDrawnInTheColourOfTheMoment()
        ' The device path is a file name in the working folder, as start.sh places it.
        Environment.CurrentDirectory = Output("001_GrafixCF/src")
        ' WaitForExit makes sure the copy exists before the form is created and loads it.
        Process.Start("cp", Path.Combine(Root(), "001_GrafixCF/src/sample.jpg") & " ""\Program Files\Grafix-CF\sample.jpg""").WaitForExit()
        Dim form As New Grafix_CF.Form1
        form.Show()
        Dim box As PictureBox = Member(form, "PBox")
        CType(Member(form, "btnDraw"), Button).PerformClick()
        ' Drawing before Work has run leaves the picture box without an image.
        Assert.IsNull(box.Image)
        CType(Member(form, "btnWork"), Button).PerformClick()
        Dim painted As New Bitmap(box.Width, box.Height)
        Using g As Graphics = Graphics.FromImage(painted)
            ' Calling the paint handler with a Graphics over painted captures exactly what it
            ' draws, which a paint on screen would not expose.
            Invoke(form, "PBox_Paint", box, New PaintEventArgs(g, box.ClientRectangle))
        End Using
        Assert.AreEqual(Color.Red.ToArgb(), painted.GetPixel(box.Width \ 2 - 1, 0).ToArgb())
        CType(Member(form, "btnBMP"), Button).PerformClick()
        CType(Member(form, "btnDraw"), Button).PerformClick()
        Dim drawn As Bitmap = box.Image
        Assert.AreEqual(200, drawn.Width)
        ' Every pixel (a,a) from row 1 to the last must be red, a diagonal from the top-left
        ' corner at one pixel per row; (0,0) is not checked.
        For a As Integer = 1 To drawn.Height - 1
            Assert.AreEqual(Color.Red.ToArgb(), drawn.GetPixel(a, a).ToArgb(), "pixel " & a)
        Next
        form.Close()
    End Sub

    <Test>
    Public Sub WorkerCountsUntilQuit()
        Dim worker As New Threads_CF.Thredd
        worker.Go()
        Threading.Thread.Sleep(2500)
        worker.Quit()
        ' After 2.5 seconds the count must lie between 2 and 4 inclusive; the range leaves room
        ' for thread timing.
        Assert.That(worker.Val, Iz.InRange(2, 4))
        Threading.Thread.Sleep(1200)
        ' Two samples 1.2 seconds apart must match, so Val no longer changes once Quit has
        ' returned.
        Dim stopped As Integer = worker.Val
        Threading.Thread.Sleep(1200)
        Assert.AreEqual(stopped, worker.Val)
        ' Set with a pause that is no number is not taken, and the form goes on.
        Dim form As New Threads_CF.Threading
        form.Show()
        CType(Member(form, "txtSleep"), TextBox).Text = "slow"
        CType(Member(form, "btnSet"), Button).PerformClick()
        form.Close()
    End Sub

    <Test>
    Public Sub MemoryGraphicHoldsTheTypedText()
        Dim form As New GDIPlusWritingtoMemory.frmGraphics1
        form.Show()
        CType(Member(form, "cmdCreateText"), Button).PerformClick()
        Dim text As Bitmap = Member(form, "ImageFortext")
        Assert.AreEqual(Color.White.ToArgb(), text.GetPixel(1, 1).ToArgb())
        Dim black As Integer = 0, white As Integer = 0
        ' The block scanned is 151 by 25, 3775 pixels; over 50 black and over 1000 white means
        ' text was drawn without filling the block.
        For x As Integer = 0 To 150
            For y As Integer = 0 To 24
                If text.GetPixel(x, y).ToArgb() = Color.Black.ToArgb() Then black += 1
                If text.GetPixel(x, y).ToArgb() = Color.White.ToArgb() Then white += 1
            Next
        Next
        Assert.That(black, Iz.GreaterThan(50))
        Assert.That(white, Iz.GreaterThan(1000))
        CType(Member(form, "cmdShowText2"), Button).PerformClick()
        ' AreSame shows the second picture box holds the very Bitmap in ImageFortext.
        Assert.AreSame(text, CType(Member(form, "picMyText2"), PictureBox).Image)
        ' The text goes at the X and Y offsets typed.
        CType(Member(form, "txtX"), TextBox).Text = "40"
        CType(Member(form, "txtY"), TextBox).Text = "30"
        CType(Member(form, "cmdCreateText"), Button).PerformClick()
        text = Member(form, "ImageFortext")
        ' With offsets 40 and 30, (1,1) is no longer white but (41,31), just inside the offset
        ' corner, is; the white area moved with the offsets.
        Assert.AreNotEqual(Color.White.ToArgb(), text.GetPixel(1, 1).ToArgb())
        Assert.AreEqual(Color.White.ToArgb(), text.GetPixel(41, 31).ToArgb())
        form.Close()
    End Sub

    <Test>
    Public Sub TextFromDbListsTheCustomersOfTheQuery()
        ' The helper waits up to five seconds for port 1433 to accept a connection before the form
        ' queries it.
        Dim server As Process = SqlServer()
        Try
            Dim form As New GDIPlusWritingtoMemory.frmGraphicsStringFromDB
            form.Show()
            CType(Member(form, "cmdGo"), Button).PerformClick()
            Dim names As New List(Of String)
            For Each control As Control In form.Controls
                If TypeOf control Is GDIPlusWritingtoMemory.ctrlCheckImages Then names.Add(CType(control, GDIPlusWritingtoMemory.ctrlCheckImages).ItemName)
            Next
            Assert.AreEqual(6, names.Count)
            Assert.AreEqual("Ana Trujillo Emparedados y helados", names(0))
            form.Close()
            ' A name painted with no width set fits after the check box, and the paint leaves the
            ' Graphics it was given usable.
            For Each control As UserControl In New UserControl() {New GDIPlusWritingtoMemory.ctrlCheckImages With {.ItemName = names(0)}, New GDIPlusWritingtoMemory.ctrlCheckImages2 With {.ItemName = names(0)}}
                Using canvas As New Bitmap(600, 40), g As Graphics = Graphics.FromImage(canvas)
                    ' Both control types keep their paint handler under the name
                    ' ctrlCheckImages_Paint, which is called directly on a 600 by 40 canvas.
                    Invoke(control, "ctrlCheckImages_Paint", control, New PaintEventArgs(g, New Rectangle(0, 0, 600, 40)))
                    ' 26 pixels are allowed for the check box; measuring with the same g after the
                    ' paint is what shows g still works.
                    Assert.That(control.Width, Iz.GreaterThanOrEqualTo(26 + g.MeasureString(names(0), New Font("Arial", 16)).Width), control.GetType().Name)
                End Using
            Next
        Finally
            Kill(server)
        End Try
    End Sub

    <Test>
    Public Sub ConnectShowsPingAndMapEachTimeAndZeroWithoutService()
        Dim service As Process = MapService(8127)
        Dim form As New Connect_CF.frmConnect
        form.Show()
        Dim connect As Button = Member(form, "btnConnect")
        Dim ping As Label = Member(form, "txtPing")
        Dim map As PictureBox = Member(form, "picGet")
        Try
            For i As Integer = 1 To 3
                ' Text and image are cleared before each click, so every pass proves they were set
                ' again.
                ping.Text = ""
                map.Image = Nothing
                Dim started As Date = Now
                connect.PerformClick()
                Assert.That(Now - started, Iz.LessThan(TimeSpan.FromSeconds(10)), "Connect " & i)
                StringAssert.EndsWith(" ms", ping.Text)
                Assert.AreEqual(300, map.Image.Width)
            Next
        Finally
            Kill(service)
        End Try
        ' With the service stopped, a click must show 0 ms and clear the image the last pass left.
        connect.PerformClick()
        Assert.AreEqual("0 ms", ping.Text)
        Assert.IsNull(map.Image)
        form.Close()
    End Sub

    <Test>
    Public Sub CommPortSendsALineAndReadsTheReply()
        ' sed -u answers each line at once without buffering, prefixing it with reply-.
        Dim partner As Process = SerialPort("COM2", "sed -u s/^/reply-/")
        Try
            Dim com As New Comm_CF.MSCommSDE
            com.PortID = 2
            Assert.That(com.OpenPort(), Iz.GreaterThan(0))
            com.Speed = Comm_CF.MSCommSDE.BaudValues.BPS96
            com.Output = "hello" & vbCrLf
            ' Five letters plus CR and LF make 7 bytes.
            Assert.AreEqual(7, com.BytesSent)
            Threading.Thread.Sleep(500)
            Assert.AreEqual("reply-hello" & vbCrLf, com.Input)
            ' With nothing to read, a read ends after the port's timeout.
            Dim started As Date = Now
            Assert.AreEqual("", com.Input)
            ' An empty read must come back in under two seconds, bounding the port's read timeout.
            Assert.That(Now - started, Iz.LessThan(TimeSpan.FromSeconds(2)))
            com.ClosePort()
            Assert.IsFalse(com.IsOpen)
            ' The form on COM2 shows a reply without Recv; a rate that is no number is named in
            ' the status and the port stays open.
            Dim form As New Comm_CF.frmCommCF
            form.Show()
            CType(Member(form, "cmbCOM"), ComboBox).SelectedIndex = 1
            CType(Member(form, "txtBaud"), TextBox).Text = "fast"
            CType(Member(form, "btnOpen"), Button).PerformClick()
            StringAssert.Contains("fast", CType(Member(form, "txtStatus"), Label).Text)
            CType(Member(form, "txtInput"), TextBox).Text = "again"
            CType(Member(form, "btnSend"), Button).PerformClick()
            ' Pumping messages for 2.5 seconds lets the form pick up the reply by itself.
            Pump(2500)
            Assert.AreEqual("reply-again" & vbCrLf, CType(Member(form, "txtOutput"), TextBox).Text)
            form.Close()
        Finally
            Kill(partner)
        End Try
        ' No pseudo-terminal is linked for COM9 here, and OpenPort reports the failure as -1.
        Dim missing As New Comm_CF.MSCommSDE
        missing.PortID = 9
        Assert.AreEqual(-1, missing.OpenPort())
    End Sub

    <Test>
    Public Sub ChartButtonFillsTheTenProductsAndChartsThem()
        Dim server As Process = SqlServer()
        Try
            ' As Excel opens the workbook: Sheet1 holds cmdChart, the code-behind starts, Open is raised.
            Dim application As New Microsoft.Office.Interop.Excel.Application
            Dim workbook As Microsoft.Office.Interop.Excel.Workbook = application.AddWorkbook()
            Dim sheet As Microsoft.Office.Interop.Excel.Worksheet = workbook.AddWorksheet("Sheet1")
            Dim button As New Microsoft.Vbe.Interop.Forms.CommandButton
            sheet.AddOLEObject("cmdChart", button)
            Dim codeBehind As New ChartDemoVB.OfficeCodeBehind
            codeBehind._Startup(application, workbook)
            workbook.RaiseOpen()
            ' A second click must still leave the ten products in A5 to A14 and a single chart, so
            ' clicking again replaces rather than adds.
            button.PerformClick()
            button.PerformClick()
            Assert.AreEqual("Cote de Blaye", sheet.Range("A5").Value)
            Assert.AreEqual(263.5D, CDec(sheet.Range("B5").Value))
            Assert.AreEqual("Rossle Sauerkraut", sheet.Range("A14").Value)
            Dim charts As Microsoft.Office.Interop.Excel.ChartObjects = sheet.ChartObjects()
            Assert.AreEqual(1, charts.Count)
            Assert.AreEqual("$A$5:$B$14", CType(charts.Item(1), Microsoft.Office.Interop.Excel.ChartObject).Chart.SourceData.Address)
        Finally
            Kill(server)
        End Try
    End Sub

    <Test>
    Public Sub ApiHoleIsFilledAndOutlinedOnTheDeviceContext()
        ' The nested GraphicHoleAPI type in the MoreGDI assembly is found by its
        ' assembly-qualified name; held as Object, pCenter and Draw are bound late at run time.
        Dim hole As Object = Activator.CreateInstance(Type.GetType("MoreGDI.Holes+GraphicHoleAPI, MoreGDI"), 50, 16)
        hole.pCenter = New Point(100, 100)
        Dim canvas As New Bitmap(200, 200)
        Using g As Graphics = Graphics.FromImage(canvas)
            g.Clear(Color.White)
            ' The Graphics must not be used between GetHdc and ReleaseHdc, and the handle is
            ' released before the Using block disposes g.
            Dim hdc As IntPtr = g.GetHdc()
            hole.Draw(hdc)
            g.ReleaseHdc(hdc)
        End Using
        Assert.AreEqual(Color.Black.ToArgb(), canvas.GetPixel(100, 100).ToArgb())
        Dim red As Integer = 0
        For x As Integer = 0 To 199
            ' Loose bounds, R over 200 and G under 60, count near-red pixels on row 100; at least
            ' two show the outline crossing that row.
            If canvas.GetPixel(x, 100).R > 200 AndAlso canvas.GetPixel(x, 100).G < 60 Then red += 1
        Next
        Assert.That(red, Iz.GreaterThanOrEqualTo(2))
    End Sub

    <Test>
    Public Sub GetMapFetchesADifferentMapForEachPosition()
        Dim service As Process = MapService(8129)
        Try
            Environment.CurrentDirectory = Output("018_GetMap/src")
            ' The stored map's device path is a file name in the working folder, as start.sh places it.
            Process.Start("cp", Path.Combine(Root(), "018_GetMap/src/Hampton01.bmp") & " ""\windows\Hampton01.bmp""").WaitForExit()
            Dim form As New GetMap.GetMap
            form.Show()
            Dim picture As PictureBox = Member(form, "picMap")
            ' The image shown at load is kept so the test can see Get replace it.
            Dim stored As Image = picture.Image
            Dim button As Button = Member(form, "btnGet")
            button.PerformClick()
            Dim first As Bitmap = picture.Image
            Assert.AreNotSame(stored, first)
            Assert.AreEqual(300, first.Width)
            ' A fingerprint of the first map is compared instead of the object, since what matters
            ' is that the content differs.
            Dim firstPixels As String = Pixels(first)
            CType(Member(form, "txtLat"), TextBox).Text = "28.5"
            button.PerformClick()
            Dim second As Bitmap = picture.Image
            Assert.AreNotEqual(firstPixels, Pixels(second))
            ' A scale or a latitude that is no number is named in a message and keeps the map
            ' shown; the next Get works.
            Dim scale As TextBox = Member(form, "txtScale")
            scale.Text = "abc"
            ' Each bad entry must bring exactly one message box and leave the same Bitmap object
            ' shown.
            Assert.AreEqual(1, MessageBoxesShownBy(AddressOf button.PerformClick))
            Assert.AreSame(second, picture.Image)
            CType(Member(form, "txtLat"), TextBox).Text = ""
            Assert.AreEqual(1, MessageBoxesShownBy(AddressOf button.PerformClick))
            Assert.AreSame(second, picture.Image)
            CType(Member(form, "txtLat"), TextBox).Text = "28.5"
            scale.Text = "0.040"
            button.PerformClick()
            Assert.AreNotSame(second, picture.Image)
            form.Close()
        Finally
            Kill(service)
        End Try
    End Sub

    ''' <summary>
    ''' Samples every third column of the top 21 rows and joins the ARGB values; a 300-wide map
    ''' gives 100 columns by 21 rows, 2100 values.
    ''' </summary>
    Private Shared Function Pixels(ByVal map As Bitmap) As String
        Dim text As New Text.StringBuilder
        For x As Integer = 0 To map.Width - 1 Step 3
            For y As Integer = 0 To 20
                text.Append(map.GetPixel(x, y).ToArgb())
            Next
        Next
        Return text.ToString()
    End Function

End Class
