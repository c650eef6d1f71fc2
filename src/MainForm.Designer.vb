<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LblMonth = New System.Windows.Forms.Label()
        Me.NumMonth = New System.Windows.Forms.NumericUpDown()
        Me.LblYear = New System.Windows.Forms.Label()
        Me.TxtYear = New System.Windows.Forms.TextBox()
        Me.LblPath = New System.Windows.Forms.Label()
        Me.TxtPath = New System.Windows.Forms.TextBox()
        Me.xDelFlag = New System.Windows.Forms.CheckBox()
        Me.xIsAmend = New System.Windows.Forms.CheckBox()
        Me.BtnTDS = New System.Windows.Forms.Button()
        Me.BtnSummary = New System.Windows.Forms.Button()
        Me.BtnStatus = New System.Windows.Forms.Button()
        Me.BtnIMS = New System.Windows.Forms.Button()
        Me.xPrgBar = New System.Windows.Forms.ProgressBar()
        Me.xLblCnt = New System.Windows.Forms.Label()
        Me.xpgbar1 = New System.Windows.Forms.ProgressBar()
        Me.xPrgLbl = New System.Windows.Forms.Label()
        CType(Me.NumMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblMonth
        '
        Me.LblMonth.AutoSize = True
        Me.LblMonth.Location = New System.Drawing.Point(12, 15)
        Me.LblMonth.Name = "LblMonth"
        Me.LblMonth.TabIndex = 0
        Me.LblMonth.Text = "Month"
        '
        'NumMonth
        '
        Me.NumMonth.Location = New System.Drawing.Point(70, 12)
        Me.NumMonth.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.NumMonth.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumMonth.Name = "NumMonth"
        Me.NumMonth.Size = New System.Drawing.Size(60, 20)
        Me.NumMonth.TabIndex = 1
        Me.NumMonth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LblYear
        '
        Me.LblYear.AutoSize = True
        Me.LblYear.Location = New System.Drawing.Point(150, 15)
        Me.LblYear.Name = "LblYear"
        Me.LblYear.TabIndex = 2
        Me.LblYear.Text = "Year"
        '
        'TxtYear
        '
        Me.TxtYear.Location = New System.Drawing.Point(190, 12)
        Me.TxtYear.Name = "TxtYear"
        Me.TxtYear.Size = New System.Drawing.Size(70, 20)
        Me.TxtYear.TabIndex = 3
        '
        'LblPath
        '
        Me.LblPath.AutoSize = True
        Me.LblPath.Location = New System.Drawing.Point(12, 45)
        Me.LblPath.Name = "LblPath"
        Me.LblPath.TabIndex = 4
        Me.LblPath.Text = "File / folder"
        '
        'TxtPath
        '
        Me.TxtPath.Location = New System.Drawing.Point(100, 42)
        Me.TxtPath.Name = "TxtPath"
        Me.TxtPath.Size = New System.Drawing.Size(348, 20)
        Me.TxtPath.TabIndex = 5
        '
        'xDelFlag
        '
        Me.xDelFlag.AutoSize = True
        Me.xDelFlag.CheckState = System.Windows.Forms.CheckState.Checked
        Me.xDelFlag.Checked = True
        Me.xDelFlag.Location = New System.Drawing.Point(12, 72)
        Me.xDelFlag.Name = "xDelFlag"
        Me.xDelFlag.TabIndex = 6
        Me.xDelFlag.Text = "Delete existing"
        '
        'xIsAmend
        '
        Me.xIsAmend.AutoSize = True
        Me.xIsAmend.Location = New System.Drawing.Point(150, 72)
        Me.xIsAmend.Name = "xIsAmend"
        Me.xIsAmend.TabIndex = 7
        Me.xIsAmend.Text = "Amendment"
        '
        'BtnTDS
        '
        Me.BtnTDS.Location = New System.Drawing.Point(12, 102)
        Me.BtnTDS.Name = "BtnTDS"
        Me.BtnTDS.Size = New System.Drawing.Size(105, 28)
        Me.BtnTDS.TabIndex = 8
        Me.BtnTDS.Text = "GSTR-7 TDS"
        '
        'BtnSummary
        '
        Me.BtnSummary.Location = New System.Drawing.Point(122, 102)
        Me.BtnSummary.Name = "BtnSummary"
        Me.BtnSummary.Size = New System.Drawing.Size(105, 28)
        Me.BtnSummary.TabIndex = 9
        Me.BtnSummary.Text = "GSTR-7 Summary"
        '
        'BtnStatus
        '
        Me.BtnStatus.Location = New System.Drawing.Point(232, 102)
        Me.BtnStatus.Name = "BtnStatus"
        Me.BtnStatus.Size = New System.Drawing.Size(105, 28)
        Me.BtnStatus.TabIndex = 10
        Me.BtnStatus.Text = "GSTR-7 Status"
        '
        'BtnIMS
        '
        Me.BtnIMS.Location = New System.Drawing.Point(342, 102)
        Me.BtnIMS.Name = "BtnIMS"
        Me.BtnIMS.Size = New System.Drawing.Size(105, 28)
        Me.BtnIMS.TabIndex = 11
        Me.BtnIMS.Text = "IMS Import"
        '
        'xPrgBar
        '
        Me.xPrgBar.Location = New System.Drawing.Point(12, 145)
        Me.xPrgBar.Name = "xPrgBar"
        Me.xPrgBar.Size = New System.Drawing.Size(436, 18)
        Me.xPrgBar.TabIndex = 12
        '
        'xLblCnt
        '
        Me.xLblCnt.AutoSize = True
        Me.xLblCnt.Location = New System.Drawing.Point(12, 168)
        Me.xLblCnt.Name = "xLblCnt"
        Me.xLblCnt.TabIndex = 13
        '
        'xpgbar1
        '
        Me.xpgbar1.Location = New System.Drawing.Point(12, 190)
        Me.xpgbar1.Name = "xpgbar1"
        Me.xpgbar1.Size = New System.Drawing.Size(436, 18)
        Me.xpgbar1.TabIndex = 14
        '
        'xPrgLbl
        '
        Me.xPrgLbl.Location = New System.Drawing.Point(12, 215)
        Me.xPrgLbl.Name = "xPrgLbl"
        Me.xPrgLbl.Size = New System.Drawing.Size(436, 40)
        Me.xPrgLbl.TabIndex = 15
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(460, 265)
        Me.Controls.Add(Me.xPrgLbl)
        Me.Controls.Add(Me.xpgbar1)
        Me.Controls.Add(Me.xLblCnt)
        Me.Controls.Add(Me.xPrgBar)
        Me.Controls.Add(Me.BtnIMS)
        Me.Controls.Add(Me.BtnStatus)
        Me.Controls.Add(Me.BtnSummary)
        Me.Controls.Add(Me.BtnTDS)
        Me.Controls.Add(Me.xIsAmend)
        Me.Controls.Add(Me.xDelFlag)
        Me.Controls.Add(Me.TxtPath)
        Me.Controls.Add(Me.LblPath)
        Me.Controls.Add(Me.TxtYear)
        Me.Controls.Add(Me.LblYear)
        Me.Controls.Add(Me.NumMonth)
        Me.Controls.Add(Me.LblMonth)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "MainForm"
        Me.Text = "GST Return Import"
        CType(Me.NumMonth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LblMonth As System.Windows.Forms.Label
    Friend WithEvents NumMonth As System.Windows.Forms.NumericUpDown
    Friend WithEvents LblYear As System.Windows.Forms.Label
    Friend WithEvents TxtYear As System.Windows.Forms.TextBox
    Friend WithEvents LblPath As System.Windows.Forms.Label
    Friend WithEvents TxtPath As System.Windows.Forms.TextBox
    Friend WithEvents xDelFlag As System.Windows.Forms.CheckBox
    Friend WithEvents xIsAmend As System.Windows.Forms.CheckBox
    Friend WithEvents BtnTDS As System.Windows.Forms.Button
    Friend WithEvents BtnSummary As System.Windows.Forms.Button
    Friend WithEvents BtnStatus As System.Windows.Forms.Button
    Friend WithEvents BtnIMS As System.Windows.Forms.Button
    Friend WithEvents xPrgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents xLblCnt As System.Windows.Forms.Label
    Friend WithEvents xpgbar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents xPrgLbl As System.Windows.Forms.Label
End Class
