' Compares two same-sized images pixel by pixel, then either paints the differing pixels red or
' groups them into clusters and outlines those clusters on a copy of the first image shown in
' picResult. The two load handlers fill bmp1 and bmp2, and each comparison handler checks both
' before doing any work. The cluster handlers build a difference mask, group touching differing
' pixels with a breadth-first flood fill, and store the groups in the shared clusters field. The
' export handler later writes that field as JSON, CSV or XML, so a cluster run must come before an
' export. The filtering variant also drops small groups and joins groups whose bounding boxes lie
' near each other, using GetBoundingBox and AreRectsClose.
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.IO

Public Class Form1
    Dim bmp1 As Bitmap
    Dim bmp2 As Bitmap
    ''' <summary>
    ''' Replaced by each cluster run and read by the exporters; it starts empty, so exporting before
    ''' any run only shows the no-clusters message.
    ''' </summary>
    Dim clusters As New List(Of List(Of Point))

    Private Sub btnLoad1_Click(sender As Object, e As EventArgs) Handles btnLoad1.Click
        Dim ofd As New OpenFileDialog()
        If ofd.ShowDialog() = DialogResult.OK Then
            ' The old bitmap is disposed only after the picture box shows the new one, so the
            ' control never paints a disposed image; if the constructor throws, bmp1 and its
            ' display stay unchanged.
            Dim previous = bmp1
            bmp1 = New Bitmap(ofd.FileName)
            pic1.Image = bmp1
            previous?.Dispose()
        End If
    End Sub

    Private Sub btnLoad2_Click(sender As Object, e As EventArgs) Handles btnLoad2.Click
        Dim ofd As New OpenFileDialog()
        If ofd.ShowDialog() = DialogResult.OK Then
            ' Same replace-then-dispose order as for the first image, applied to bmp2 and pic2.
            Dim previous = bmp2
            bmp2 = New Bitmap(ofd.FileName)
            pic2.Image = bmp2
            previous?.Dispose()
        End If
    End Sub

    Private Sub btnCompare_Click(sender As Object, e As EventArgs) Handles btnCompare.Click
        If bmp1 Is Nothing OrElse bmp2 Is Nothing Then
            MessageBox.Show("Please load both images!")
            Exit Sub
        End If

        ' Pixels are read at equal coordinates in both images, so a size mismatch would index past
        ' the edge of the smaller bitmap.
        If bmp1.Width <> bmp2.Width OrElse bmp1.Height <> bmp2.Height Then
            MessageBox.Show("Images must be the same size.")
            Exit Sub
        End If

        Dim result As New Bitmap(bmp1.Width, bmp1.Height)
        Dim diffCount As Integer = 0

        For y = 0 To bmp1.Height - 1
            For x = 0 To bmp1.Width - 1
                Dim c1 = bmp1.GetPixel(x, y)
                Dim c2 = bmp2.GetPixel(x, y)

                ' The threshold here is fixed at 20 rather than taken from the slider, and one
                ' channel over it is enough: R 100 against 125 differs by 25, so the pixel turns
                ' red. CInt makes the subtraction run in Integer, so 10 - 30 gives -20 rather than
                ' leaving Byte's range.
                If Math.Abs(CInt(c1.R) - c2.R) > 20 OrElse Math.Abs(CInt(c1.G) - c2.G) > 20 OrElse Math.Abs(CInt(c1.B) - c2.B) > 20 Then
                    result.SetPixel(x, y, Color.Red)
                    diffCount += 1
                Else
                    ' Unchanged pixels keep the first image's color, so the output is that image
                    ' with its differences painted red.
                    result.SetPixel(x, y, c1)
                End If
            Next
        Next

        ' Disposes the previous result before replacing it; this handler leaves clusters
        ' untouched, so a later export still reflects the last cluster run.
        picResult.Image?.Dispose()
        picResult.Image = result
        MessageBox.Show("Differences found: " & diffCount)
    End Sub


    Private Sub btnFindClusters_Click(sender As Object, e As EventArgs) Handles btnFindClusters.Click
        If bmp1 Is Nothing OrElse bmp2 Is Nothing Then
            MessageBox.Show("Please load both images!")
            Exit Sub
        End If

        If bmp1.Width <> bmp2.Width OrElse bmp1.Height <> bmp2.Height Then
            MessageBox.Show("Images must be the same size.")
            Exit Sub
        End If

        Dim imgWidth = bmp1.Width
        Dim imgHeight = bmp1.Height
        ' Read at click time, with the label refreshed to match the value actually used; a higher
        ' value marks fewer pixels.
        Dim threshold = tbSensitivity.Value
        lblSensitivityValue.Text = threshold.ToString()
        ' Indexed as (row, column), that is (y, x), the reverse of Point's order; every access
        ' below follows this.
        Dim isDifferent(imgHeight - 1, imgWidth - 1) As Boolean

        ' Step 1: Create a boolean mask of differing pixels
        For y = 0 To imgHeight - 1
            For x = 0 To imgWidth - 1
                Dim c1 = bmp1.GetPixel(x, y)
                Dim c2 = bmp2.GetPixel(x, y)

                If Math.Abs(CInt(c1.R) - c2.R) > threshold OrElse
               Math.Abs(CInt(c1.G) - c2.G) > threshold OrElse
               Math.Abs(CInt(c1.B) - c2.B) > threshold Then
                    isDifferent(y, x) = True
                End If
            Next
        Next

        ' Step 2: Flood Fill to find clusters
        Dim visited(imgHeight - 1, imgWidth - 1) As Boolean
        clusters = New List(Of List(Of Point))
        ' Four-way neighbors only, so pixels touching only at a corner, such as (0,0) and (1,1),
        ' end up in two separate clusters.
        Dim directions = New Point() {
        New Point(1, 0), New Point(-1, 0), New Point(0, 1), New Point(0, -1)
    }

        For y = 0 To imgHeight - 1
            For x = 0 To imgWidth - 1
                ' Seeds are found in row-major order, so clusters are numbered by where their
                ' first pixel appears, top rows first.
                If isDifferent(y, x) AndAlso Not visited(y, x) Then
                    ' Flood fill
                    Dim pointQueue As New Queue(Of Point)()
                    Dim currentCluster As New List(Of Point)()
                    pointQueue.Enqueue(New Point(x, y))
                    ' Marking a pixel when it is queued, not when it is dequeued, stops two
                    ' neighbors from queuing it twice, so each differing pixel lands in exactly
                    ' one cluster.
                    visited(y, x) = True

                    While pointQueue.Count > 0
                        Dim p = pointQueue.Dequeue()
                        currentCluster.Add(p)

                        For Each dir In directions
                            Dim nx = p.X + dir.X
                            Dim ny = p.Y + dir.Y

                            ' Bounds are checked before the arrays are indexed, so pixels on the
                            ' image edge never read outside them.
                            If nx >= 0 AndAlso ny >= 0 AndAlso nx < imgWidth AndAlso ny < imgHeight Then
                                If isDifferent(ny, nx) AndAlso Not visited(ny, nx) Then
                                    visited(ny, nx) = True
                                    pointQueue.Enqueue(New Point(nx, ny))
                                End If
                            End If
                        Next
                    End While

                    ' Each cluster holds at least its seed pixel, so the Min and Max calls below
                    ' never run on an empty list.
                    clusters.Add(currentCluster)
                End If
            Next
        Next

        ' Step 3: Take the 2 largest clusters
        Dim topClusters = clusters.OrderByDescending(Function(c) c.Count).Take(2).ToList()

        ' Step 4: Draw circles around the largest clusters
        Dim bmpResult = New Bitmap(bmp1)
        ' Each channel is drawn from 60 to 254, since Next excludes its upper bound, which keeps
        ' outlines away from near-black.
        Dim colorRandom As New Random()

        ' Drawing happens on a copy of the first image, so bmp1 stays unmarked for later runs.
        Using g As Graphics = Graphics.FromImage(bmpResult)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim labelFont As New Font("Arial", 20, FontStyle.Bold)
            ' Every cluster gets an outline and the number j + 1, the same id the exporters write
            ' for it.
            For j = 0 To clusters.Count - 1
                Dim cluster = clusters(j)
                Dim minX = cluster.Min(Function(p) p.X)
                Dim minY = cluster.Min(Function(p) p.Y)
                Dim maxX = cluster.Max(Function(p) p.X)
                Dim maxY = cluster.Max(Function(p) p.Y)
                ' Pad the rectangle by 6 pixels in all directions
                Dim paddedRect = New Rectangle(minX, minY, maxX - minX, maxY - minY)
                ' Inflate grows every side, so a box (10, 20, 4, 3) becomes (4, 14, 16, 15).
                paddedRect.Inflate(6, 6)

                ' Draw a number for clusters to distinguish them
                Dim clusterColor = Color.FromArgb(255, colorRandom.Next(60, 255), colorRandom.Next(60, 255), colorRandom.Next(60, 255))
                Using clusterPen As New Pen(clusterColor, 2)
                    g.DrawEllipse(clusterPen, paddedRect)
                End Using
                g.DrawString($"{j + 1}", labelFont, Brushes.Black, paddedRect.X, paddedRect.Y - 25)
            Next

            ' The top clusters are drawn after the others, so their thick red outlines sit on top.
            ' OrderByDescending is stable, so equal sizes keep scan order, and with fewer than two
            ' clusters only those that exist are circled.
            For Each cluster In topClusters
                Dim minX = cluster.Min(Function(p) p.X)
                Dim minY = cluster.Min(Function(p) p.Y)
                Dim maxX = cluster.Max(Function(p) p.X)
                Dim maxY = cluster.Max(Function(p) p.Y)
                ' Pad the rectangle by 12 pixels in all directions
                Dim paddedRect = New Rectangle(minX, minY, maxX - minX, maxY - minY)
                paddedRect.Inflate(12, 12)


                ' Draw a bigger red circle around the biggest clusters
                Using redPen As New Pen(Color.Red, 6)
                    g.DrawEllipse(redPen, paddedRect)
                End Using
            Next
            ' The font is released here, while the Graphics is still open.
            labelFont.Dispose()
        End Using

        picResult.Image?.Dispose()
        picResult.Image = bmpResult
        MessageBox.Show($"Clusters found: {clusters.Count}. Largest two highlighted.")
    End Sub

    Private Sub tbSensitivity_Scroll(sender As Object, e As EventArgs) Handles tbSensitivity.Scroll

        ' Only mirrors the slider; nothing is recomputed until a button is pressed.
        lblSensitivityValue.Text = tbSensitivity.Value.ToString()
    End Sub

    ''' <summary>
    ''' This works like btnFindClusters_Click but drops small clusters and merges close ones before drawing.
    ''' </summary>
    Private Sub btnFilterAndMerge_Click(sender As Object, e As EventArgs) Handles btnFilterAndMerge.Click
        If bmp1 Is Nothing OrElse bmp2 Is Nothing Then
            MessageBox.Show("Please load both images!")
            Exit Sub
        End If

        If bmp1.Width <> bmp2.Width OrElse bmp1.Height <> bmp2.Height Then
            MessageBox.Show("Images must be the same size.")
            Exit Sub
        End If

        Dim imgWidth = bmp1.Width
        Dim imgHeight = bmp1.Height
        Dim threshold = tbSensitivity.Value
        ' Both values are read at click time, like the sensitivity above.
        Dim minClusterSize = tbMinClusterSize.Value
        Dim mergeDistance = tbMergeDistance.Value

        lblSensitivityValue.Text = threshold.ToString()
        lblMinClusterValue.Text = minClusterSize.ToString()
        lblMergeDistanceValue.Text = mergeDistance.ToString()
        Dim isDifferent(imgHeight - 1, imgWidth - 1) As Boolean

        ' Step 1: Create a boolean mask of differing pixels
        For y = 0 To imgHeight - 1
            For x = 0 To imgWidth - 1
                Dim c1 = bmp1.GetPixel(x, y)
                Dim c2 = bmp2.GetPixel(x, y)

                If Math.Abs(CInt(c1.R) - c2.R) > threshold OrElse
               Math.Abs(CInt(c1.G) - c2.G) > threshold OrElse
               Math.Abs(CInt(c1.B) - c2.B) > threshold Then
                    isDifferent(y, x) = True
                End If
            Next
        Next

        ' Step 2: Flood Fill to find clusters
        Dim visited(imgHeight - 1, imgWidth - 1) As Boolean
        clusters = New List(Of List(Of Point))
        Dim directions = New Point() {
        New Point(1, 0), New Point(-1, 0), New Point(0, 1), New Point(0, -1)
    }

        For y = 0 To imgHeight - 1
            For x = 0 To imgWidth - 1
                If isDifferent(y, x) AndAlso Not visited(y, x) Then
                    ' Flood fill
                    Dim pointQueue As New Queue(Of Point)()
                    Dim currentCluster As New List(Of Point)()
                    pointQueue.Enqueue(New Point(x, y))
                    visited(y, x) = True

                    While pointQueue.Count > 0
                        Dim p = pointQueue.Dequeue()
                        currentCluster.Add(p)

                        For Each dir In directions
                            Dim nx = p.X + dir.X
                            Dim ny = p.Y + dir.Y

                            If nx >= 0 AndAlso ny >= 0 AndAlso nx < imgWidth AndAlso ny < imgHeight Then
                                If isDifferent(ny, nx) AndAlso Not visited(ny, nx) Then
                                    visited(ny, nx) = True
                                    pointQueue.Enqueue(New Point(nx, ny))
                                End If
                            End If
                        Next
                    End While

                    ' Only keep clusters that are large enough
                    If currentCluster.Count >= minClusterSize Then
                        ' Clusters below the minimum are dropped, but their pixels stay visited,
                        ' so they are never seeded again; a minimum of 0 or 1 keeps every cluster.
                        clusters.Add(currentCluster)
                    End If
                End If
            Next
        Next

        ' *** MERGE CLOSE CLUSTERS ***
        Dim merged = True
        ' Repeats until a full pass over all pairs finds nothing close. After each merge the scan
        ' starts over, because indices have shifted and the grown cluster's box has changed.
        While merged
            merged = False

            For i = 0 To clusters.Count - 2
                For j = i + 1 To clusters.Count - 1
                    ' Boxes are recomputed for every pair because clusters(i) may have grown in an
                    ' earlier pass.
                    Dim rectA = GetBoundingBox(clusters(i))
                    Dim rectB = GetBoundingBox(clusters(j))

                    ' Merged clusters need not be connected; the result holds cluster i's points
                    ' followed by cluster j's.
                    If AreRectsClose(rectA, rectB, mergeDistance) Then
                        ' Merge clusters
                        clusters(i).AddRange(clusters(j))
                        ' Removing j shifts every later cluster down one place, which is why both
                        ' loops are left at once.
                        clusters.RemoveAt(j)
                        merged = True
                        ' This leaves only the inner loop; the check below leaves the outer one,
                        ' and the While begins a fresh pass.
                        Exit For ' start over
                    End If
                Next
                If merged Then Exit For
            Next
        End While
        

        ' Step 3: Take the 2 largest clusters
        Dim topClusters = clusters.OrderByDescending(Function(c) c.Count).Take(2).ToList()

        ' Step 4: Draw circles around the largest clusters
        Dim bmpResult = New Bitmap(bmp1)
        Dim colorRandom As New Random()

        Using g As Graphics = Graphics.FromImage(bmpResult)
            g.SmoothingMode = SmoothingMode.AntiAlias
            Dim labelFont As New Font("Arial", 22, FontStyle.Bold)

            ' Draw ALL clusters with random-colored shapes and numbers
            For j = 0 To clusters.Count - 1
                Dim cluster = clusters(j)
                Dim rect = GetBoundingBox(cluster)
                rect.Inflate(6, 6)
                ' Channels range from 80 to 254 here.
                Dim clusterColor = Color.FromArgb(255, colorRandom.Next(80, 255), colorRandom.Next(80, 255), colorRandom.Next(80, 255))

                Using clusterPen As New Pen(clusterColor, 3)
                    ' The checkbox only switches between a rectangle and the ellipse drawn inside
                    ' the same padded box.
                    If chkShowBoundingBoxes.Checked Then
                        g.DrawRectangle(clusterPen, rect)
                    Else
                        g.DrawEllipse(clusterPen, rect)
                    End If
                End Using

                ' Labels use the final index after merging, matching the export ids.
                If chkShowLabels.Checked Then
                    g.DrawString($"{j + 1}", labelFont, Brushes.Black, rect.X, rect.Y - 30)
                End If
            Next

            ' Draw BIG red circles around top 2 largest clusters
            For Each cluster In topClusters
                Dim rect = GetBoundingBox(cluster)
                rect.Inflate(12, 12)
                Using redPen As New Pen(Color.Red, 6)
                    If chkShowBoundingBoxes.Checked Then
                        g.DrawRectangle(redPen, rect)
                    Else
                        g.DrawEllipse(redPen, rect)
                    End If
                End Using
            Next
            labelFont.Dispose()
        End Using

        picResult.Image?.Dispose()
        picResult.Image = bmpResult
        ' The count is taken after filtering and merging, so it can be lower than the number of
        ' flood-fill groups.
        MessageBox.Show($"Clusters after filtering + merging: {clusters.Count}")
    End Sub

    Private Sub tbMinClusterSize_Scroll(sender As Object, e As EventArgs) Handles tbMinClusterSize.Scroll
        lblMinClusterValue.Text = tbMinClusterSize.Value.ToString()
    End Sub

    Private Sub tbMergeDistance_Scroll(sender As Object, e As EventArgs) Handles tbMergeDistance.Scroll
        lblMergeDistanceValue.Text = tbMergeDistance.Value.ToString()
    End Sub

    ''' <summary>
    ''' Width and height are max minus min, so points (3,5) and (7,6) give (3, 5, 4, 1) and a
    ''' single-pixel cluster gives zero size. The list must not be empty, because Min throws on an
    ''' empty sequence.
    ''' </summary>
    Private Function GetBoundingBox(cluster As List(Of Point)) As Rectangle
        Dim minX = cluster.Min(Function(p) p.X)
        Dim minY = cluster.Min(Function(p) p.Y)
        Dim maxX = cluster.Max(Function(p) p.X)
        Dim maxY = cluster.Max(Function(p) p.Y)
        Return New Rectangle(minX, minY, maxX - minX, maxY - minY)
    End Function

    ''' <summary>
    ''' Rectangle is a structure passed by value, so inflating r1 leaves the caller's copy alone.
    ''' With r1 (0,0,10,10) and a distance of 5, the test box runs from -5 to 15 on x, so r2 at x =
    ''' 12 counts as close and r2 at x = 15 does not.
    ''' </summary>
    Private Function AreRectsClose(r1 As Rectangle, r2 As Rectangle, distance As Integer) As Boolean
        r1.Inflate(distance, distance)
        Return r1.IntersectsWith(r2)
    End Function

    Private Sub btnExportClusters_Click(sender As Object, e As EventArgs) Handles btnExportClusters.Click
        ' The list is only filled by a cluster run, so loaded images alone are not enough to
        ' export.
        If clusters Is Nothing OrElse clusters.Count = 0 Then
            MessageBox.Show("No clusters to export.")
            Exit Sub
        End If

        Dim sfd As New SaveFileDialog() With {
        .Filter = "JSON|*.json|CSV|*.csv|XML|*.xml",
        .FileName = "clusters"
    }

        If sfd.ShowDialog() <> DialogResult.OK Then Exit Sub

        ' The file name's extension picks the format, ignoring case; the chosen filter entry
        ' itself is not consulted.
        Select Case Path.GetExtension(sfd.FileName).ToLower()
            Case ".json"
                ExportClustersJSON(sfd.FileName)
            Case ".csv"
                ExportClustersCSV(sfd.FileName)
            Case ".xml"
                ExportClustersXML(sfd.FileName)
            Case Else
                ' Any other extension writes nothing and skips the success message.
                MessageBox.Show("Please choose a .json, .csv or .xml file name.")
                Exit Sub
        End Select

        MessageBox.Show("Cluster export complete.")
    End Sub

    ''' <summary>
    ''' Writes JSON by hand with each cluster's id, pixel count, bounding box and every point; all
    ''' values are integers, so nothing needs escaping.
    ''' </summary>
    Private Sub ExportClustersJSON(filePath As String)
        Dim sb As New StringBuilder()
        sb.AppendLine("[")

        For i = 0 To clusters.Count - 1
            Dim cluster = clusters(i)
            Dim rect = GetBoundingBox(cluster)

            sb.AppendLine("  {")
            sb.AppendLine($"    ""id"": {i + 1},")
            sb.AppendLine($"    ""pixelCount"": {cluster.Count},")
            sb.AppendLine($"    ""boundingBox"": {{ ""x"": {rect.X}, ""y"": {rect.Y}, ""w"": {rect.Width}, ""h"": {rect.Height} }},")
            sb.AppendLine("    ""points"": [")

            For k = 0 To cluster.Count - 1
                Dim pt = cluster(k)
                ' A comma follows every point but the last, so three points give commas after k =
                ' 0 and k = 1 only; clusters are separated the same way below.
                sb.AppendLine($"      {{ ""x"": {pt.X}, ""y"": {pt.Y} }}" & If(k < cluster.Count - 1, ",", ""))
            Next

            sb.AppendLine("    ]")
            sb.AppendLine("  }" & If(i < clusters.Count - 1, ",", ""))
        Next

        sb.AppendLine("]")
        File.WriteAllText(filePath, sb.ToString())
    End Sub

    Private Sub ExportClustersCSV(filePath As String)
        ' CSV holds one summary row per cluster with its box, but no individual points.
        Using writer As New StreamWriter(filePath)
            writer.WriteLine("ClusterID,PixelCount,X,Y,Width,Height")
            For i = 0 To clusters.Count - 1
                Dim rect = GetBoundingBox(clusters(i))
                writer.WriteLine($"{i + 1},{clusters(i).Count},{rect.X},{rect.Y},{rect.Width},{rect.Height}")
            Next
        End Using
    End Sub

    Private Sub ExportClustersXML(filePath As String)
        ' XML nests each cluster's bounding box and full point list under one Clusters root
        ' element.
        Dim writer As New StreamWriter(filePath)
        writer.WriteLine("<Clusters>")

        For i = 0 To clusters.Count - 1
            Dim cluster = clusters(i)
            Dim rect = GetBoundingBox(cluster)

            writer.WriteLine($"  <Cluster id=""{i + 1}"" pixelCount=""{cluster.Count}"">")
            writer.WriteLine($"    <BoundingBox x=""{rect.X}"" y=""{rect.Y}"" width=""{rect.Width}"" height=""{rect.Height}""/>")
            writer.WriteLine("    <Points>")

            For Each pt In cluster
                writer.WriteLine($"      <Point x=""{pt.X}"" y=""{pt.Y}""/>")
            Next

            writer.WriteLine("    </Points>")
            writer.WriteLine("  </Cluster>")
        Next

        writer.WriteLine("</Clusters>")
        writer.Close()
    End Sub


End Class
