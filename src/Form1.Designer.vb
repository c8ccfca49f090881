<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.pic1 = New System.Windows.Forms.PictureBox()
        Me.pic2 = New System.Windows.Forms.PictureBox()
        Me.picResult = New System.Windows.Forms.PictureBox()
        Me.btnLoad1 = New System.Windows.Forms.Button()
        Me.btnLoad2 = New System.Windows.Forms.Button()
        Me.btnCompare = New System.Windows.Forms.Button()
        Me.btnFindClusters = New System.Windows.Forms.Button()
        Me.tbSensitivity = New System.Windows.Forms.TrackBar()
        Me.lblSensitivityValue = New System.Windows.Forms.Label()
        Me.btnFilterAndMerge = New System.Windows.Forms.Button()
        Me.tbMinClusterSize = New System.Windows.Forms.TrackBar()
        Me.lblMinClusterValue = New System.Windows.Forms.Label()
        Me.tbMergeDistance = New System.Windows.Forms.TrackBar()
        Me.lblMergeDistanceValue = New System.Windows.Forms.Label()
        Me.chkShowLabels = New System.Windows.Forms.CheckBox()
        Me.chkShowBoundingBoxes = New System.Windows.Forms.CheckBox()
        Me.btnExportClusters = New System.Windows.Forms.Button()
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbSensitivity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMinClusterSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tbMergeDistance, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pic1
        '
        Me.pic1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic1.Location = New System.Drawing.Point(12, 12)
        Me.pic1.Name = "pic1"
        Me.pic1.Size = New System.Drawing.Size(480, 270)
        Me.pic1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic1.TabIndex = 0
        Me.pic1.TabStop = False
        '
        'pic2
        '
        Me.pic2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic2.Location = New System.Drawing.Point(509, 12)
        Me.pic2.Name = "pic2"
        Me.pic2.Size = New System.Drawing.Size(480, 270)
        Me.pic2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pic2.TabIndex = 1
        Me.pic2.TabStop = False
        '
        'picResult
        '
        Me.picResult.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picResult.Location = New System.Drawing.Point(1004, 12)
        Me.picResult.Name = "picResult"
        Me.picResult.Size = New System.Drawing.Size(480, 270)
        Me.picResult.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picResult.TabIndex = 2
        Me.picResult.TabStop = False
        '
        'btnLoad1
        '
        Me.btnLoad1.AutoSize = True
        Me.btnLoad1.Location = New System.Drawing.Point(12, 299)
        Me.btnLoad1.Name = "btnLoad1"
        Me.btnLoad1.Size = New System.Drawing.Size(124, 33)
        Me.btnLoad1.TabIndex = 3
        Me.btnLoad1.Text = "Load Image 1"
        Me.btnLoad1.UseVisualStyleBackColor = True
        '
        'btnLoad2
        '
        Me.btnLoad2.AutoSize = True
        Me.btnLoad2.Location = New System.Drawing.Point(509, 299)
        Me.btnLoad2.Name = "btnLoad2"
        Me.btnLoad2.Size = New System.Drawing.Size(124, 33)
        Me.btnLoad2.TabIndex = 4
        Me.btnLoad2.Text = "Load Image 2"
        Me.btnLoad2.UseVisualStyleBackColor = True
        '
        'btnCompare
        '
        Me.btnCompare.AutoSize = True
        Me.btnCompare.Location = New System.Drawing.Point(1004, 299)
        Me.btnCompare.Name = "btnCompare"
        Me.btnCompare.Size = New System.Drawing.Size(141, 33)
        Me.btnCompare.TabIndex = 5
        Me.btnCompare.Text = "Find Differences"
        Me.btnCompare.UseVisualStyleBackColor = True
        '
        'btnFindClusters
        '
        Me.btnFindClusters.AutoSize = True
        Me.btnFindClusters.Location = New System.Drawing.Point(1034, 338)
        Me.btnFindClusters.Name = "btnFindClusters"
        Me.btnFindClusters.Size = New System.Drawing.Size(141, 33)
        Me.btnFindClusters.TabIndex = 6
        Me.btnFindClusters.Text = "Find Clusters"
        Me.btnFindClusters.UseVisualStyleBackColor = True
        '
        'tbSensitivity
        '
        Me.tbSensitivity.Location = New System.Drawing.Point(1181, 338)
        Me.tbSensitivity.Maximum = 255
        Me.tbSensitivity.Minimum = 1
        Me.tbSensitivity.Name = "tbSensitivity"
        Me.tbSensitivity.Size = New System.Drawing.Size(104, 56)
        Me.tbSensitivity.TabIndex = 8
        Me.tbSensitivity.TickFrequency = 10
        Me.tbSensitivity.Value = 20
        '
        'lblSensitivityValue
        '
        Me.lblSensitivityValue.AutoSize = True
        Me.lblSensitivityValue.Location = New System.Drawing.Point(1291, 338)
        Me.lblSensitivityValue.Name = "lblSensitivityValue"
        Me.lblSensitivityValue.Size = New System.Drawing.Size(28, 23)
        Me.lblSensitivityValue.TabIndex = 9
        Me.lblSensitivityValue.Text = "20"
        '
        'btnFilterAndMerge
        '
        Me.btnFilterAndMerge.AutoSize = True
        Me.btnFilterAndMerge.Location = New System.Drawing.Point(1034, 377)
        Me.btnFilterAndMerge.Name = "btnFilterAndMerge"
        Me.btnFilterAndMerge.Size = New System.Drawing.Size(221, 33)
        Me.btnFilterAndMerge.TabIndex = 10
        Me.btnFilterAndMerge.Text = "with Filtering and Merging"
        Me.btnFilterAndMerge.UseVisualStyleBackColor = True
        '
        'tbMinClusterSize
        '
        Me.tbMinClusterSize.Location = New System.Drawing.Point(1275, 377)
        Me.tbMinClusterSize.Maximum = 500
        Me.tbMinClusterSize.Minimum = 1
        Me.tbMinClusterSize.Name = "tbMinClusterSize"
        Me.tbMinClusterSize.Size = New System.Drawing.Size(104, 56)
        Me.tbMinClusterSize.TabIndex = 11
        Me.tbMinClusterSize.TickFrequency = 20
        Me.tbMinClusterSize.Value = 30
        '
        'lblMinClusterValue
        '
        Me.lblMinClusterValue.AutoSize = True
        Me.lblMinClusterValue.Location = New System.Drawing.Point(1385, 377)
        Me.lblMinClusterValue.Name = "lblMinClusterValue"
        Me.lblMinClusterValue.Size = New System.Drawing.Size(28, 23)
        Me.lblMinClusterValue.TabIndex = 12
        Me.lblMinClusterValue.Text = "30"
        '
        'tbMergeDistance
        '
        Me.tbMergeDistance.Location = New System.Drawing.Point(1275, 410)
        Me.tbMergeDistance.Maximum = 200
        Me.tbMergeDistance.Minimum = 1
        Me.tbMergeDistance.Name = "tbMergeDistance"
        Me.tbMergeDistance.Size = New System.Drawing.Size(104, 56)
        Me.tbMergeDistance.TabIndex = 13
        Me.tbMergeDistance.TickFrequency = 10
        Me.tbMergeDistance.Value = 25
        '
        'lblMergeDistanceValue
        '
        Me.lblMergeDistanceValue.AutoSize = True
        Me.lblMergeDistanceValue.Location = New System.Drawing.Point(1385, 410)
        Me.lblMergeDistanceValue.Name = "lblMergeDistanceValue"
        Me.lblMergeDistanceValue.Size = New System.Drawing.Size(28, 23)
        Me.lblMergeDistanceValue.TabIndex = 14
        Me.lblMergeDistanceValue.Text = "25"
        '
        'chkShowLabels
        '
        Me.chkShowLabels.AutoSize = True
        Me.chkShowLabels.Location = New System.Drawing.Point(1240, 448)
        Me.chkShowLabels.Name = "chkShowLabels"
        Me.chkShowLabels.Size = New System.Drawing.Size(183, 27)
        Me.chkShowLabels.TabIndex = 15
        Me.chkShowLabels.Text = "Show Cluster Labels"
        Me.chkShowLabels.UseVisualStyleBackColor = True
        '
        'chkShowBoundingBoxes
        '
        Me.chkShowBoundingBoxes.AutoSize = True
        Me.chkShowBoundingBoxes.Location = New System.Drawing.Point(1240, 472)
        Me.chkShowBoundingBoxes.Name = "chkShowBoundingBoxes"
        Me.chkShowBoundingBoxes.Size = New System.Drawing.Size(201, 27)
        Me.chkShowBoundingBoxes.TabIndex = 16
        Me.chkShowBoundingBoxes.Text = "Show Bounding Boxes"
        Me.chkShowBoundingBoxes.UseVisualStyleBackColor = True
        '
        'btnExportClusters
        '
        Me.btnExportClusters.AutoSize = True
        Me.btnExportClusters.Location = New System.Drawing.Point(1034, 494)
        Me.btnExportClusters.Name = "btnExportClusters"
        Me.btnExportClusters.Size = New System.Drawing.Size(168, 33)
        Me.btnExportClusters.TabIndex = 17
        Me.btnExportClusters.Text = "Export Cluster Data"
        Me.btnExportClusters.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 23.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1503, 552)
        Me.Controls.Add(Me.btnExportClusters)
        Me.Controls.Add(Me.chkShowBoundingBoxes)
        Me.Controls.Add(Me.chkShowLabels)
        Me.Controls.Add(Me.lblMergeDistanceValue)
        Me.Controls.Add(Me.tbMergeDistance)
        Me.Controls.Add(Me.lblMinClusterValue)
        Me.Controls.Add(Me.tbMinClusterSize)
        Me.Controls.Add(Me.btnFilterAndMerge)
        Me.Controls.Add(Me.lblSensitivityValue)
        Me.Controls.Add(Me.tbSensitivity)
        Me.Controls.Add(Me.btnFindClusters)
        Me.Controls.Add(Me.btnCompare)
        Me.Controls.Add(Me.btnLoad2)
        Me.Controls.Add(Me.btnLoad1)
        Me.Controls.Add(Me.picResult)
        Me.Controls.Add(Me.pic2)
        Me.Controls.Add(Me.pic1)
        Me.Font = New System.Drawing.Font("Segoe UI", 10.2!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Find the differences!"
        CType(Me.pic1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picResult, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbSensitivity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMinClusterSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tbMergeDistance, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents pic1 As PictureBox
    Friend WithEvents pic2 As PictureBox
    Friend WithEvents picResult As PictureBox
    Friend WithEvents btnLoad1 As Button
    Friend WithEvents btnLoad2 As Button
    Friend WithEvents btnCompare As Button
    Friend WithEvents btnFindClusters As Button
    Friend WithEvents tbSensitivity As TrackBar
    Friend WithEvents lblSensitivityValue As Label
    Friend WithEvents btnFilterAndMerge As Button
    Friend WithEvents tbMinClusterSize As TrackBar
    Friend WithEvents lblMinClusterValue As Label
    Friend WithEvents tbMergeDistance As TrackBar
    Friend WithEvents lblMergeDistanceValue As Label
    Friend WithEvents chkShowLabels As CheckBox
    Friend WithEvents chkShowBoundingBoxes As CheckBox
    Friend WithEvents btnExportClusters As Button
End Class
