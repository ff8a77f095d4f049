''' <summary>
''' Drives Form1 as a user does: fills its boxes, clicks its buttons and reads PictureBox1 off the
''' screen (needs a display, such as xvfb-run).
''' </summary>
Public Class Form1Tests

    ' The README's first try: depth 10 m, heights 5/4/3/2/1 m, periods 15/12/10/10/10 s.
    Private Shared ReadOnly FirstTry As String() = {"Depth", "10", "Wheight1", "5", "Period1", "15", "Wheight2", "4", "Period2", "12",
        "Wheight3", "3", "Period3", "10", "Wheight4", "2", "Period4", "10", "Wheight5", "1", "Period5", "10"}

    Private Shared ReadOnly Defaults As String() = {"Xdis", "5", "Ydis", "5", "Thetaa", "25", "Phii", "20", "Lee", "1200", "Lss", "900",
        "Incident", "0", "Wtype", "1"}

    Private Shared Function Started() As Form1
        ' Application.Run installs this context; the animation's Await resumes through it.
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        Dim f As New Form1
        f.Show()
        Pump(300)
        Return f
    End Function

    Private Shared Sub Fill(f As Form1, ParamArray boxesAndTexts As String())
        For n = 0 To boxesAndTexts.Length - 1 Step 2
            Box(f, boxesAndTexts(n)).Text = boxesAndTexts(n + 1)
        Next
    End Sub

    Private Shared Sub AssertHolds(f As Form1, boxesAndTexts As String())
        For n = 0 To boxesAndTexts.Length - 1 Step 2
            Assert.Equal(boxesAndTexts(n + 1), Box(f, boxesAndTexts(n)).Text)
        Next
    End Sub

    Private Shared Function Box(f As Form1, name As String) As Control
        Return f.Controls.Find(name, True)(0)
    End Function

    Private Shared Sub Click(f As Form1, button As String, Optional ms As Integer = 300)
        CType(Box(f, button), Button).PerformClick()
        Pump(ms)
    End Sub

    Private Shared Sub Pump(ms As Integer)
        Dim until = DateTime.Now.AddMilliseconds(ms)
        Do While DateTime.Now < until
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    Private Shared Function Shot(f As Form1, name As String) As Bitmap
        Dim c = Box(f, name)
        Dim r = c.RectangleToScreen(c.ClientRectangle)
        Dim b As New Bitmap(r.Width, r.Height)
        Using gr = Graphics.FromImage(b)
            gr.CopyFromScreen(r.Location, Point.Empty, r.Size)
        End Using
        Return b
    End Function

    ' Wave 1 from the first try, with the given boxes changed, drawn by 波形顯示, then cleared.
    Private Shared Function StillFrame(f As Form1, ParamArray boxesAndTexts As String()) As Bitmap
        Fill(f, FirstTry)
        Fill(f, boxesAndTexts)
        Click(f, "Button1")
        StillFrame = Shot(f, "PictureBox1")
        Click(f, "Button6")
    End Function

    ' Counts the pixels of b at which counted(x, y) holds.
    Private Shared Function Pixels(b As Bitmap, counted As Func(Of Integer, Integer, Boolean)) As Integer
        Dim n = 0
        For x = 0 To b.Width - 1
            For y = 0 To b.Height - 1
                If counted(x, y) Then n += 1
            Next
        Next
        Return n
    End Function

    Private Shared Function IsBlue(b As Bitmap, x As Integer, y As Integer) As Boolean
        Return b.GetPixel(x, y).B > 200 AndAlso b.GetPixel(x, y).R < 80 AndAlso b.GetPixel(x, y).G < 80
    End Function

    Private Shared Function BluePixels(b As Bitmap) As Integer
        Return Pixels(b, Function(x, y) IsBlue(b, x, y))
    End Function

    Private Shared Function Differing(a As Bitmap, b As Bitmap) As Integer
        Return Pixels(a, Function(x, y) a.GetPixel(x, y) <> b.GetPixel(x, y))
    End Function

    <Fact>
    Public Sub Start_OpensWithTheDefaultsReadableCaptionsAndTheGraphicsForClear()
        Using f = Started()
            AssertHolds(f, Defaults)
            For Each name In {"Button2", "Button1", "Button6"}
                Dim b = Shot(f, name)
                Dim back = b.GetPixel(b.Width \ 2, 4)
                ' Inside the border, a drawn caption is all that differs from the button's colour.
                Assert.True(Pixels(b, Function(x, y) x > 3 AndAlso y > 3 AndAlso x < b.Width - 4 AndAlso y < b.Height - 4 AndAlso
                                                   b.GetPixel(x, y) <> back) > 20, name & "'s caption is not drawn")
            Next
            Click(f, "Button6")      ' clear works at once: Form_Load took PictureBox1's graphics
        End Using
    End Sub

    <Fact>
    Public Sub Animate_DrawsTheWavesAndMovesThemUntilClear()
        Using f = Started()
            Fill(f, FirstTry)
            Click(f, "Button2", 200)
            Dim first = Shot(f, "PictureBox1")
            Assert.True(BluePixels(first) > 1000)
            Pump(1500)
            Assert.True(Differing(first, Shot(f, "PictureBox1")) > 500)
            Click(f, "Button2", 200)        ' started again while it runs
            Click(f, "Button6", 1200)       ' no animation draws over the clear
            Assert.Equal(0, BluePixels(Shot(f, "PictureBox1")))
        End Using
    End Sub

    <Fact>
    Public Sub StillFrame_DrawsWave1InTheChosenWaveform()
        Dim shots As List(Of Bitmap), fromAbove As Bitmap
        Using f = Started()
            shots = {"1", "2", "3"}.Select(Function(waveform) StillFrame(f, "Wtype", waveform)).ToList()
            fromAbove = StillFrame(f, "Wheight1", "0.000001", "Thetaa", "0", "Phii", "0")
        End Using
        Assert.True(BluePixels(shots(0)) > 1000)
        Assert.True(Differing(shots(0), shots(1)) > 1000)     ' crest lines and ray lines
        Assert.Equal(0, Pixels(shots(2), Function(x, y) IsBlue(shots(2), x, y) <> (IsBlue(shots(0), x, y) OrElse IsBlue(shots(1), x, y))))  ' both
        ' Seen from straight above (天頂角 0), a flat sea is a grid, not a line.
        Assert.True(BluePixels(fromAbove) > 5000)
    End Sub

    <Fact>
    Public Sub Clear_WipesThePictureBlanksTheWaveAndPutsTheViewDefaultsBack()
        Using f = Started()
            Fill(f, FirstTry)
            Fill(f, "Xdis", "10", "Ydis", "8", "Thetaa", "30", "Phii", "25", "Lee", "1500", "Lss", "800", "Incident", "10", "Wtype", "3")
            Click(f, "Button1")
            Assert.True(BluePixels(Shot(f, "PictureBox1")) > 1000)
            Click(f, "Button6")
            Assert.Equal(0, BluePixels(Shot(f, "PictureBox1")))
            AssertHolds(f, Defaults)
            For n = 0 To FirstTry.Length - 1 Step 2
                Assert.Equal("", Box(f, FirstTry(n)).Text.Trim())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub StillFrame_IsScaledByTheHeightNotByThePeriod()
        Using f = Started()
            ' A wave a micrometre high leaves the sea flat, whatever its period.
            Dim slow = StillFrame(f, "Depth", "100", "Wheight1", "0.000001", "Period1", "16")
            Assert.True(Differing(StillFrame(f, "Depth", "100", "Wheight1", "0.000001", "Period1", "8"), slow) < 1000)
        End Using
    End Sub

End Class
