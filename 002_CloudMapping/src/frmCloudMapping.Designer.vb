<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCloudMapping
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
        Me.BtnMasterdbInsert = New System.Windows.Forms.Button()
        Me.lstNewTable = New System.Windows.Forms.ListBox()
        Me.btnDropTable = New System.Windows.Forms.Button()
        Me.txtQry = New System.Windows.Forms.TextBox()
        Me.btnTransdbInsert = New System.Windows.Forms.Button()
        Me.BtnSP_Insert = New System.Windows.Forms.Button()
        Me.BtnspTransaction = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.BtnTableOnly = New System.Windows.Forms.Button()
        Me.BtnCopyTableWise = New System.Windows.Forms.Button()
        Me.BtnExit = New System.Windows.Forms.Button()
        Me.lblCopyFiles = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.dtpDate = New System.Windows.Forms.DateTimePicker()
        Me.BtnTransfer = New System.Windows.Forms.Button()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnMasterdbInsert
        '
        Me.BtnMasterdbInsert.Location = New System.Drawing.Point(54, 310)
        Me.BtnMasterdbInsert.Name = "BtnMasterdbInsert"
        Me.BtnMasterdbInsert.Size = New System.Drawing.Size(112, 69)
        Me.BtnMasterdbInsert.TabIndex = 0
        Me.BtnMasterdbInsert.Text = "Master db Insert"
        Me.BtnMasterdbInsert.UseVisualStyleBackColor = True
        '
        'lstNewTable
        '
        Me.lstNewTable.FormattingEnabled = True
        Me.lstNewTable.ItemHeight = 16
        Me.lstNewTable.Location = New System.Drawing.Point(0, 12)
        Me.lstNewTable.Name = "lstNewTable"
        Me.lstNewTable.Size = New System.Drawing.Size(280, 292)
        Me.lstNewTable.TabIndex = 1
        '
        'btnDropTable
        '
        Me.btnDropTable.Location = New System.Drawing.Point(286, 235)
        Me.btnDropTable.Name = "btnDropTable"
        Me.btnDropTable.Size = New System.Drawing.Size(103, 69)
        Me.btnDropTable.TabIndex = 2
        Me.btnDropTable.Text = "Drop Table in Cloud"
        Me.btnDropTable.UseVisualStyleBackColor = True
        '
        'txtQry
        '
        Me.txtQry.Location = New System.Drawing.Point(286, 12)
        Me.txtQry.Multiline = True
        Me.txtQry.Name = "txtQry"
        Me.txtQry.Size = New System.Drawing.Size(322, 149)
        Me.txtQry.TabIndex = 3
        '
        'btnTransdbInsert
        '
        Me.btnTransdbInsert.Location = New System.Drawing.Point(172, 309)
        Me.btnTransdbInsert.Name = "btnTransdbInsert"
        Me.btnTransdbInsert.Size = New System.Drawing.Size(112, 69)
        Me.btnTransdbInsert.TabIndex = 0
        Me.btnTransdbInsert.Text = "Transaction db Insert"
        Me.btnTransdbInsert.UseVisualStyleBackColor = True
        '
        'BtnSP_Insert
        '
        Me.BtnSP_Insert.Location = New System.Drawing.Point(395, 235)
        Me.BtnSP_Insert.Name = "BtnSP_Insert"
        Me.BtnSP_Insert.Size = New System.Drawing.Size(103, 69)
        Me.BtnSP_Insert.TabIndex = 2
        Me.BtnSP_Insert.Text = "SP Insert Master"
        Me.BtnSP_Insert.UseVisualStyleBackColor = True
        '
        'BtnspTransaction
        '
        Me.BtnspTransaction.Location = New System.Drawing.Point(504, 235)
        Me.BtnspTransaction.Name = "BtnspTransaction"
        Me.BtnspTransaction.Size = New System.Drawing.Size(103, 69)
        Me.BtnspTransaction.TabIndex = 2
        Me.BtnspTransaction.Text = "SP Insert Transaction"
        Me.BtnspTransaction.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(286, 310)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(112, 69)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Data Insert Only"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'BtnTableOnly
        '
        Me.BtnTableOnly.Location = New System.Drawing.Point(404, 310)
        Me.BtnTableOnly.Name = "BtnTableOnly"
        Me.BtnTableOnly.Size = New System.Drawing.Size(94, 69)
        Me.BtnTableOnly.TabIndex = 0
        Me.BtnTableOnly.Text = "Table Only"
        Me.BtnTableOnly.UseVisualStyleBackColor = True
        '
        'BtnCopyTableWise
        '
        Me.BtnCopyTableWise.Location = New System.Drawing.Point(504, 310)
        Me.BtnCopyTableWise.Name = "BtnCopyTableWise"
        Me.BtnCopyTableWise.Size = New System.Drawing.Size(103, 69)
        Me.BtnCopyTableWise.TabIndex = 0
        Me.BtnCopyTableWise.Text = "Copy"
        Me.BtnCopyTableWise.UseVisualStyleBackColor = True
        '
        'BtnExit
        '
        Me.BtnExit.Location = New System.Drawing.Point(611, 309)
        Me.BtnExit.Name = "BtnExit"
        Me.BtnExit.Size = New System.Drawing.Size(103, 69)
        Me.BtnExit.TabIndex = 0
        Me.BtnExit.Text = "Exit"
        Me.BtnExit.UseVisualStyleBackColor = True
        '
        'lblCopyFiles
        '
        Me.lblCopyFiles.AutoSize = True
        Me.lblCopyFiles.Location = New System.Drawing.Point(295, 183)
        Me.lblCopyFiles.Name = "lblCopyFiles"
        Me.lblCopyFiles.Size = New System.Drawing.Size(83, 16)
        Me.lblCopyFiles.TabIndex = 4
        Me.lblCopyFiles.Text = "Copy Files"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.dtpDate)
        Me.GroupBox1.Controls.Add(Me.BtnTransfer)
        Me.GroupBox1.Location = New System.Drawing.Point(661, 124)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(214, 142)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "One Day Transfer"
        '
        'dtpDate
        '
        Me.dtpDate.CustomFormat = "dd/MMM/yyyy"
        Me.dtpDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.Location = New System.Drawing.Point(6, 22)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.Size = New System.Drawing.Size(200, 23)
        Me.dtpDate.TabIndex = 0
        '
        'BtnTransfer
        '
        Me.BtnTransfer.Location = New System.Drawing.Point(36, 59)
        Me.BtnTransfer.Name = "BtnTransfer"
        Me.BtnTransfer.Size = New System.Drawing.Size(103, 69)
        Me.BtnTransfer.TabIndex = 2
        Me.BtnTransfer.Text = "Transfer"
        Me.BtnTransfer.UseVisualStyleBackColor = True
        '
        'frmCloudMapping
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(877, 398)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lblCopyFiles)
        Me.Controls.Add(Me.txtQry)
        Me.Controls.Add(Me.BtnspTransaction)
        Me.Controls.Add(Me.BtnSP_Insert)
        Me.Controls.Add(Me.btnDropTable)
        Me.Controls.Add(Me.lstNewTable)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.btnTransdbInsert)
        Me.Controls.Add(Me.BtnExit)
        Me.Controls.Add(Me.BtnCopyTableWise)
        Me.Controls.Add(Me.BtnTableOnly)
        Me.Controls.Add(Me.BtnMasterdbInsert)
        Me.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmCloudMapping"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnMasterdbInsert As System.Windows.Forms.Button
    Friend WithEvents lstNewTable As System.Windows.Forms.ListBox
    Friend WithEvents btnDropTable As System.Windows.Forms.Button
    Friend WithEvents txtQry As System.Windows.Forms.TextBox
    Friend WithEvents btnTransdbInsert As System.Windows.Forms.Button
    Friend WithEvents BtnSP_Insert As System.Windows.Forms.Button
    Friend WithEvents BtnspTransaction As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents BtnTableOnly As System.Windows.Forms.Button
    Friend WithEvents BtnCopyTableWise As System.Windows.Forms.Button
    Friend WithEvents BtnExit As System.Windows.Forms.Button
    Friend WithEvents lblCopyFiles As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents BtnTransfer As System.Windows.Forms.Button

End Class
