' The tests drive the real Form1 as a user does: they make the images, press the buttons and
' answer each dialog the button opens.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Helpers shared by both test classes. Every image and export goes into one folder under the
''' system temp path, created with a random name the first time the module is used.
''' </summary>
Module Ui
    ReadOnly TempFolder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>Saves a w by h PNG filled with back, then changed by draw, and returns its path.</summary>
    Function Png(w As Integer, h As Integer, back As Color, Optional draw As Action(Of Bitmap) = Nothing) As String
        ' A random name for each call, so no test reads a file left by another.
        Dim file = Path.Combine(TempFolder, Path.GetRandomFileName() & ".png")
        Using bmp As New Bitmap(w, h)
            Using g = Graphics.FromImage(bmp)
                g.Clear(back)
            End Using
            ' The draw callback runs after the Graphics is disposed, so it may call SetPixel or
            ' open its own Graphics on the bitmap.
            If draw IsNot Nothing Then draw(bmp)
            bmp.Save(file, Imaging.ImageFormat.Png)
        End Using
        Return file
    End Function

    ''' <summary>A grey w by h PNG with white rectangles on it.</summary>
    Function Blobs(w As Integer, h As Integer, ParamArray rects() As Rectangle) As String
        ' FillRectangles covers Width by Height pixels from each rectangle's corner. For example,
        ' Rectangle(20, 20, 10, 8) gives 80 white pixels on x 20 to 29 and y 20 to 27.
        Return Png(w, h, Color.Gray, Sub(b)
                                         Using g = Graphics.FromImage(b)
                                             g.FillRectangles(Brushes.White, rects)
                                         End Using
                                     End Sub)
    End Function

    ''' <summary>
    ''' Clicks the button and answers each dialog it opens: types path into a file dialog's name box,
    ''' then presses its Open, Save or OK button.
    ''' </summary>
    Sub Press(button As Button, Optional path As String = Nothing)
        ' A Windows Forms timer ticks on the UI thread. The message loop of a modal dialog keeps
        ' pumping it while PerformClick is still blocked below.
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' ToList takes a snapshot, because clicking the accept
                                       ' button closes the dialog and changes
                                       ' Application.OpenForms while the loop runs.
                                       For Each dialog In Application.OpenForms.OfType(Of Form)().Where(Function(f) f.Modal).ToList()
                                           ' A file dialog's name box is taken to be its first
                                           ' ComboBox with the DropDown style. A dialog without
                                           ' one, such as a message box, is only accepted.
                                           Dim nameBox = dialog.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                                           If nameBox IsNot Nothing Then nameBox.Text = path
                                           ' The accept button must be a Button, or the cast
                                           ' throws inside the tick.
                                           CType(dialog.AcceptButton, Button).PerformClick()
                                       Next
                                   End Sub
            timer.Start()
            ' PerformClick returns only after the click handler and all its dialogs finish. The
            ' Using then disposes the timer, so it cannot answer dialogs in later steps.
            button.PerformClick()
        End Using
    End Sub

    Sub LoadImages(form As Form1, image1 As String, image2 As String)
        Press(form.btnLoad1, image1)
        Press(form.btnLoad2, image2)
    End Sub

    ''' <summary>Exports the clusters to a new file with the given extension and returns its path.</summary>
    Function Export(form As Form1, extension As String) As String
        ' The test below passes ".JSON" in capitals and still parses the file as JSON, so the form
        ' must choose the format without regard to case.
        Dim file = Path.Combine(TempFolder, Path.GetRandomFileName() & extension)
        Press(form.btnExportClusters, file)
        Return file
    End Function

    ''' <summary>Exports the clusters as CSV and checks its rows below the header.</summary>
    Sub AssertCsv(form As Form1, ParamArray rows() As String)
        ' The lines are compared in order, so clusters must be written in the order given. With no
        ' rows, the file must hold the header alone.
        Assert.Equal({"ClusterID,PixelCount,X,Y,Width,Height"}.Concat(rows), File.ReadAllLines(Export(form, ".csv")))
    End Sub

    ''' <summary>
    ''' Reads the bitmap the box holds, not what is drawn on screen. An empty box makes the cast or
    ''' the call fail.
    ''' </summary>
    Function Pixel(box As PictureBox, x As Integer, y As Integer) As Color
        Return CType(box.Image, Bitmap).GetPixel(x, y)
    End Function
End Module

''' <summary>
''' xUnit makes a new instance for each test, so each one builds its own copy of the three-cluster
''' image.
''' </summary>
Public Class JobTests
    ' Three clusters: 80 pixels at (20, 20), 6 at (50, 20) and 1 at (60, 60).
    Private ReadOnly ThreeClusters As String = Blobs(80, 80, New Rectangle(20, 20, 10, 8), New Rectangle(50, 20, 3, 2), New Rectangle(60, 60, 1, 1))

    <Fact>
    Public Sub StartOpensTheMainWindow()
        Dim title As String = Nothing
        Dim controls = 0
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       ' Waits until the program's entry point has created and
                                       ' shown its Form1, then records the title and control count
                                       ' and closes it.
                                       Dim main = Application.OpenForms.OfType(Of Form1)().FirstOrDefault()
                                       If main Is Nothing Then Return
                                       title = main.Text
                                       controls = main.Controls.Count
                                       main.Close()
                                   End Sub
            timer.Start()
            ' The call blocks until the main window closes. Only the tick above closes it, letting
            ' the test go on.
            GetType(Form1).Assembly.EntryPoint.Invoke(Nothing, Nothing)
        End Using
        Assert.Equal("Find the differences!", title)
        ' Controls.Count counts only the form's direct children.
        Assert.Equal(17, controls)
    End Sub

    <Fact>
    Public Sub LoadButtonsShowTheChosenImages()
        Using form As New Form1()
            form.Show()
            LoadImages(form, Png(10, 8, Color.Green), Png(10, 8, Color.Blue))
            ' (9, 7) is the last pixel of a 10 by 8 image, so the whole chosen image must be held.
            Assert.Equal(Color.Green.ToArgb(), Pixel(form.pic1, 9, 7).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), Pixel(form.pic2, 9, 7).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub FindDifferencesMarksPixelsDifferingByMoreThan20()
        Dim back = Color.FromArgb(0, 0, 200)
        Using form As New Form1()
            form.Show()
            LoadImages(form, Png(6, 6, back), Png(6, 6, back, Sub(b)
                                                                   ' Red differs by 21, one more than the default of
                                                                   ' 20.
                                                                   b.SetPixel(1, 1, Color.FromArgb(21, 0, 200))
                                                                   ' Every channel differs by exactly 20, and the pixel
                                                                   ' stays unmarked. So the limit is strict and applies
                                                                   ' to each channel on its own, not to their sum of
                                                                   ' 60.
                                                                   b.SetPixel(2, 2, Color.FromArgb(20, 20, 220))
                                                               End Sub))
            Press(form.btnCompare)
            Assert.Equal(Color.Red.ToArgb(), Pixel(form.picResult, 1, 1).ToArgb())
            Assert.Equal(back.ToArgb(), Pixel(form.picResult, 2, 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub FindClustersCirclesTheTwoLargestAndKeepsTheList()
        Using form As New Form1()
            form.Show()
            LoadImages(form, Png(80, 80, Color.Gray), ThreeClusters)
            Press(form.btnFindClusters)
            ' The top of the thick red ellipse 12 pixels around the largest cluster, and where it
            ' would be around the smallest.
            Assert.Equal(Color.Red.ToArgb(), Pixel(form.picResult, 24, 8).ToArgb())
            ' The largest cluster's box starts at y 20, so its ellipse top is at 20 - 12 = 8. The
            ' 1-pixel cluster at (60, 60) would put it at 48. That pixel is not red, so only the
            ' two largest clusters are circled.
            Assert.NotEqual(Color.Red.ToArgb(), Pixel(form.picResult, 60, 48).ToArgb())
            ' All three clusters stay in the list, though only two are circled. Width and height
            ' are last minus first coordinate, so 10 by 8 pixels gives 9,7.
            AssertCsv(form, "1,80,20,20,9,7", "2,6,50,20,2,1", "3,1,60,60,0,0")
        End Using
    End Sub

    <Fact>
    Public Sub SlidersShowTheirValues()
        ' OnKeyDown is protected on Control, so it is reached through reflection.
        Dim keyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Using form As New Form1()
            form.Show()
            ' Under Xvfb no window has the keyboard, so the arrow key goes straight to each slider.
            For Each slider In {form.tbSensitivity, form.tbMinClusterSize, form.tbMergeDistance}
                keyDown.Invoke(slider, {New KeyEventArgs(Keys.Right)})
            Next
            ' Each label must show its slider's value after one Right key.
            Assert.Equal({"21", "31", "26"}, {form.lblSensitivityValue.Text, form.lblMinClusterValue.Text, form.lblMergeDistanceValue.Text})
        End Using
    End Sub

    <Fact>
    Public Sub FilteringAndMergingDrawsEllipsesOrBoxesAndLabels()
        Using form As New Form1()
            form.Show()
            ' One 10 by 10 blob of 100 pixels, at x and y 20 to 29.
            LoadImages(form, Png(60, 60, Color.Gray), Blobs(60, 60, New Rectangle(20, 20, 10, 10)))
            ' The red shape's corner at (8, 8), and the label's place above the red shape.
            Dim corner = Function() Pixel(form.picResult, 8, 8).ToArgb() = Color.Red.ToArgb()
            ' Range(14, 26) covers x 14 to 39, and y 0 to 4 lies above the red shape's top edge at
            ' 8.
            Dim labelled = Function() Enumerable.Range(14, 26).Any(Function(x) Enumerable.Range(0, 5).Any(Function(y) Pixel(form.picResult, x, y).ToArgb() = Color.Black.ToArgb()))
            Press(form.btnFilterAndMerge)
            Assert.False(corner())
            Assert.False(labelled())
            ' Both boxes start unchecked, which is why the first press drew neither box nor label.
            form.chkShowBoundingBoxes.Checked = True
            form.chkShowLabels.Checked = True
            Press(form.btnFilterAndMerge)
            Assert.True(corner())
            Assert.True(labelled())
            AssertCsv(form, "1,100,20,20,9,9")
        End Using
    End Sub

    <Fact>
    Public Sub ExportWritesTheSameClustersAsJsonCsvAndXml()
        Using form As New Form1()
            form.Show()
            LoadImages(form, Png(80, 80, Color.Gray), ThreeClusters)
            Press(form.btnFindClusters)
            Dim csv = File.ReadAllLines(Export(form, ".csv")).Skip(1)
            ' JavaScriptSerializer gives Object() for JSON arrays and a string-keyed dictionary
            ' for objects, which the late-bound lookups below rely on.
            Dim json = DirectCast(New Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(File.ReadAllText(Export(form, ".JSON"))), Object())
            Dim xml = XElement.Load(Export(form, ".xml"))
            ' JSON names the box sizes w and h, while XML uses width and height.
            Assert.Equal(csv, json.Select(Function(c) $"{c("id")},{c("pixelCount")},{c("boundingBox")("x")},{c("boundingBox")("y")},{c("boundingBox")("w")},{c("boundingBox")("h")}"))
            Assert.Equal(csv, xml.<Cluster>.Select(Function(c) $"{c.@id},{c.@pixelCount},{c.<BoundingBox>.@x},{c.<BoundingBox>.@y},{c.<BoundingBox>.@width},{c.<BoundingBox>.@height}"))
            Dim jsonPoints = json.Select(Function(c) String.Join(" ", DirectCast(c("points"), Object()).Select(Function(p) $"{p("x")},{p("y")}")))
            Dim xmlPoints = xml.<Cluster>.Select(Function(c) String.Join(" ", c.<Points>.<Point>.Select(Function(p) $"{p.@x},{p.@y}")))
            Assert.Equal(xmlPoints, jsonPoints)
            ' Each cluster lists one point per pixel.
            Assert.Equal({80, 6, 1}, jsonPoints.Select(Function(p) p.Split(" "c).Length))
            ' The last cluster is the single pixel at (60, 60).
            Assert.Equal("60,60", jsonPoints.Last())
        End Using
    End Sub
End Class

Public Class RuleTests
    <Fact>
    Public Sub ThresholdIsStrictOnEachChannelAndCornersDoNotJoin()
        Using form As New Form1()
            form.Show()
            LoadImages(form, Png(20, 20, Color.Black), Png(20, 20, Color.Black, Sub(b)
                                                                                    b.SetPixel(1, 1, Color.FromArgb(50, 0, 0))
                                                                                    b.SetPixel(5, 5, Color.FromArgb(0, 51, 0))
                                                                                    b.SetPixel(10, 10, Color.FromArgb(0, 0, 255))
                                                                                    b.SetPixel(11, 11, Color.FromArgb(255, 0, 0))
                                                                                End Sub))
            form.tbSensitivity.Value = 50
            Press(form.btnFindClusters)
            AssertCsv(form, "1,1,5,5,0,0", "2,1,10,10,0,0", "3,1,11,11,0,0")
        End Using
    End Sub

    <Fact>
    Public Sub SmallClustersAreDroppedBeforeMergingAndMergesRepeatUntilNoneAreClose()
        Using form As New Form1()
            form.Show()
            ' A merges with B, whose joint box then lies close to C. D stays exactly 5 below that box,
            ' and the single pixel beside A is dropped first.
            LoadImages(form, Png(40, 40, Color.Gray), Blobs(40, 40,
                New Rectangle(10, 10, 5, 5), New Rectangle(18, 18, 5, 5), New Rectangle(24, 2, 5, 5),
                New Rectangle(10, 27, 5, 5), New Rectangle(16, 10, 1, 1)))
            form.tbMinClusterSize.Value = 5
            form.tbMergeDistance.Value = 5
            Press(form.btnFilterAndMerge)
            AssertCsv(form, "1,75,10,2,18,20", "2,25,10,27,4,4")
        End Using
    End Sub

    <Fact>
    Public Sub MistakesLeaveTheResultAsItWas()
        Using form As New Form1()
            form.Show()
            ' Exporting before any clusters exist must not create the file.
            Assert.False(File.Exists(Export(form, ".csv")))
            ' First only the first image is loaded. Then a 12 by 10 second image is added, whose
            ' size differs from the 10 by 10 first image.
            For Each secondImage In {Nothing, Png(12, 10, Color.White)}
                If secondImage Is Nothing Then Press(form.btnLoad1, Png(10, 10, Color.Black)) Else Press(form.btnLoad2, secondImage)
                For Each button In {form.btnCompare, form.btnFindClusters, form.btnFilterAndMerge}
                    Press(button)
                    ' No button may set a result in either case.
                    Assert.Null(form.picResult.Image)
                Next
            Next
        End Using
    End Sub
End Class
