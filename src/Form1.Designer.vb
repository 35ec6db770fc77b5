<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LabelMode = New System.Windows.Forms.Label()
        Me.ComboBoxMode = New System.Windows.Forms.ComboBox()
        Me.LabelHyouType = New System.Windows.Forms.Label()
        Me.ComboBoxHyouType = New System.Windows.Forms.ComboBox()
        Me.LabelDecimal = New System.Windows.Forms.Label()
        Me.NumericUpDownDecimal = New System.Windows.Forms.NumericUpDown()
        Me.LabelHyouName = New System.Windows.Forms.Label()
        Me.TextBoxHyouName = New System.Windows.Forms.TextBox()
        Me.ButtonRun = New System.Windows.Forms.Button()
        Me.LabelPath = New System.Windows.Forms.Label()
        Me.TextBoxPath = New System.Windows.Forms.TextBox()
        Me.LabelSheet = New System.Windows.Forms.Label()
        Me.TextBoxSheet = New System.Windows.Forms.TextBox()
        Me.LabelTopCell = New System.Windows.Forms.Label()
        Me.TextBoxTopCell = New System.Windows.Forms.TextBox()
        Me.ButtonExcelNew = New System.Windows.Forms.Button()
        Me.ButtonExcelOpen = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        CType(Me.NumericUpDownDecimal, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelMode
        '
        Me.LabelMode.AutoSize = True
        Me.LabelMode.Location = New System.Drawing.Point(12, 15)
        Me.LabelMode.Name = "LabelMode"
        Me.LabelMode.Text = "頂点の選び方"
        '
        'ComboBoxMode
        '
        Me.ComboBoxMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMode.Items.AddRange(New Object() {"原点から最も遠い頂点", "最長辺の頂点", "最短辺の頂点", "ランダム"})
        Me.ComboBoxMode.Location = New System.Drawing.Point(130, 12)
        Me.ComboBoxMode.Name = "ComboBoxMode"
        Me.ComboBoxMode.Size = New System.Drawing.Size(200, 20)
        Me.ComboBoxMode.TabIndex = 0
        '
        'LabelHyouType
        '
        Me.LabelHyouType.AutoSize = True
        Me.LabelHyouType.Location = New System.Drawing.Point(12, 45)
        Me.LabelHyouType.Name = "LabelHyouType"
        Me.LabelHyouType.Text = "表の形式"
        '
        'ComboBoxHyouType
        '
        Me.ComboBoxHyouType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxHyouType.Items.AddRange(New Object() {"倍面積（S, S/2）", "面積（計算式）"})
        Me.ComboBoxHyouType.Location = New System.Drawing.Point(130, 42)
        Me.ComboBoxHyouType.Name = "ComboBoxHyouType"
        Me.ComboBoxHyouType.Size = New System.Drawing.Size(200, 20)
        Me.ComboBoxHyouType.TabIndex = 1
        '
        'LabelDecimal
        '
        Me.LabelDecimal.AutoSize = True
        Me.LabelDecimal.Location = New System.Drawing.Point(12, 75)
        Me.LabelDecimal.Name = "LabelDecimal"
        Me.LabelDecimal.Text = "小数点以下の桁数"
        '
        'NumericUpDownDecimal
        '
        Me.NumericUpDownDecimal.Location = New System.Drawing.Point(130, 72)
        Me.NumericUpDownDecimal.Maximum = New Decimal(New Integer() {6, 0, 0, 0})
        Me.NumericUpDownDecimal.Name = "NumericUpDownDecimal"
        Me.NumericUpDownDecimal.Size = New System.Drawing.Size(60, 19)
        Me.NumericUpDownDecimal.TabIndex = 2
        Me.NumericUpDownDecimal.Value = New Decimal(New Integer() {2, 0, 0, 0})
        '
        'LabelHyouName
        '
        Me.LabelHyouName.AutoSize = True
        Me.LabelHyouName.Location = New System.Drawing.Point(12, 105)
        Me.LabelHyouName.Name = "LabelHyouName"
        Me.LabelHyouName.Text = "表題"
        '
        'TextBoxHyouName
        '
        Me.TextBoxHyouName.Location = New System.Drawing.Point(130, 102)
        Me.TextBoxHyouName.Name = "TextBoxHyouName"
        Me.TextBoxHyouName.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxHyouName.TabIndex = 3
        '
        'ButtonRun
        '
        Me.ButtonRun.Location = New System.Drawing.Point(130, 132)
        Me.ButtonRun.Name = "ButtonRun"
        Me.ButtonRun.Size = New System.Drawing.Size(200, 25)
        Me.ButtonRun.TabIndex = 4
        Me.ButtonRun.Text = "三斜求積"
        '
        'LabelPath
        '
        Me.LabelPath.AutoSize = True
        Me.LabelPath.Location = New System.Drawing.Point(12, 175)
        Me.LabelPath.Name = "LabelPath"
        Me.LabelPath.Text = "既存のブック"
        '
        'TextBoxPath
        '
        Me.TextBoxPath.Location = New System.Drawing.Point(130, 172)
        Me.TextBoxPath.Name = "TextBoxPath"
        Me.TextBoxPath.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxPath.TabIndex = 5
        '
        'LabelSheet
        '
        Me.LabelSheet.AutoSize = True
        Me.LabelSheet.Location = New System.Drawing.Point(12, 205)
        Me.LabelSheet.Name = "LabelSheet"
        Me.LabelSheet.Text = "シート名"
        '
        'TextBoxSheet
        '
        Me.TextBoxSheet.Location = New System.Drawing.Point(130, 202)
        Me.TextBoxSheet.Name = "TextBoxSheet"
        Me.TextBoxSheet.Size = New System.Drawing.Size(200, 19)
        Me.TextBoxSheet.TabIndex = 6
        '
        'LabelTopCell
        '
        Me.LabelTopCell.AutoSize = True
        Me.LabelTopCell.Location = New System.Drawing.Point(12, 235)
        Me.LabelTopCell.Name = "LabelTopCell"
        Me.LabelTopCell.Text = "表の左上のセル"
        '
        'TextBoxTopCell
        '
        Me.TextBoxTopCell.Location = New System.Drawing.Point(130, 232)
        Me.TextBoxTopCell.Name = "TextBoxTopCell"
        Me.TextBoxTopCell.Size = New System.Drawing.Size(60, 19)
        Me.TextBoxTopCell.TabIndex = 7
        '
        'ButtonExcelNew
        '
        Me.ButtonExcelNew.Enabled = False
        Me.ButtonExcelNew.Location = New System.Drawing.Point(12, 265)
        Me.ButtonExcelNew.Name = "ButtonExcelNew"
        Me.ButtonExcelNew.Size = New System.Drawing.Size(155, 25)
        Me.ButtonExcelNew.TabIndex = 8
        Me.ButtonExcelNew.Text = "新規ブックへ書き出し"
        '
        'ButtonExcelOpen
        '
        Me.ButtonExcelOpen.Enabled = False
        Me.ButtonExcelOpen.Location = New System.Drawing.Point(175, 265)
        Me.ButtonExcelOpen.Name = "ButtonExcelOpen"
        Me.ButtonExcelOpen.Size = New System.Drawing.Size(155, 25)
        Me.ButtonExcelOpen.TabIndex = 9
        Me.ButtonExcelOpen.Text = "既存ブックへ書き出し"
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.DefaultExt = "xlsx"
        Me.SaveFileDialog1.Filter = "Excel ブック (*.xlsx)|*.xlsx"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 302)
        Me.Controls.Add(Me.LabelMode)
        Me.Controls.Add(Me.ComboBoxMode)
        Me.Controls.Add(Me.LabelHyouType)
        Me.Controls.Add(Me.ComboBoxHyouType)
        Me.Controls.Add(Me.LabelDecimal)
        Me.Controls.Add(Me.NumericUpDownDecimal)
        Me.Controls.Add(Me.LabelHyouName)
        Me.Controls.Add(Me.TextBoxHyouName)
        Me.Controls.Add(Me.ButtonRun)
        Me.Controls.Add(Me.LabelPath)
        Me.Controls.Add(Me.TextBoxPath)
        Me.Controls.Add(Me.LabelSheet)
        Me.Controls.Add(Me.TextBoxSheet)
        Me.Controls.Add(Me.LabelTopCell)
        Me.Controls.Add(Me.TextBoxTopCell)
        Me.Controls.Add(Me.ButtonExcelNew)
        Me.Controls.Add(Me.ButtonExcelOpen)
        Me.Name = "Form1"
        Me.Text = "三斜求積"
        CType(Me.NumericUpDownDecimal, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents LabelMode As System.Windows.Forms.Label
    Friend WithEvents ComboBoxMode As System.Windows.Forms.ComboBox
    Friend WithEvents LabelHyouType As System.Windows.Forms.Label
    Friend WithEvents ComboBoxHyouType As System.Windows.Forms.ComboBox
    Friend WithEvents LabelDecimal As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownDecimal As System.Windows.Forms.NumericUpDown
    Friend WithEvents LabelHyouName As System.Windows.Forms.Label
    Friend WithEvents TextBoxHyouName As System.Windows.Forms.TextBox
    Friend WithEvents ButtonRun As System.Windows.Forms.Button
    Friend WithEvents LabelPath As System.Windows.Forms.Label
    Friend WithEvents TextBoxPath As System.Windows.Forms.TextBox
    Friend WithEvents LabelSheet As System.Windows.Forms.Label
    Friend WithEvents TextBoxSheet As System.Windows.Forms.TextBox
    Friend WithEvents LabelTopCell As System.Windows.Forms.Label
    Friend WithEvents TextBoxTopCell As System.Windows.Forms.TextBox
    Friend WithEvents ButtonExcelNew As System.Windows.Forms.Button
    Friend WithEvents ButtonExcelOpen As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
End Class
