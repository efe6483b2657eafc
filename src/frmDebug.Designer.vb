<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDebug
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cTxbLog = New System.Windows.Forms.TextBox
        Me.cBtnClearLog = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cTxbLog
        '
        Me.cTxbLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cTxbLog.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.cTxbLog.Location = New System.Drawing.Point(12, 12)
        Me.cTxbLog.Multiline = True
        Me.cTxbLog.Name = "cTxbLog"
        Me.cTxbLog.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.cTxbLog.Size = New System.Drawing.Size(527, 258)
        Me.cTxbLog.TabIndex = 0
        Me.cTxbLog.WordWrap = False
        '
        'cBtnClearLog
        '
        Me.cBtnClearLog.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cBtnClearLog.Location = New System.Drawing.Point(464, 276)
        Me.cBtnClearLog.Name = "cBtnClearLog"
        Me.cBtnClearLog.Size = New System.Drawing.Size(75, 23)
        Me.cBtnClearLog.TabIndex = 1
        Me.cBtnClearLog.Text = "ClearLog"
        Me.cBtnClearLog.UseVisualStyleBackColor = True
        '
        'frmDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(551, 311)
        Me.Controls.Add(Me.cBtnClearLog)
        Me.Controls.Add(Me.cTxbLog)
        Me.Name = "frmDebug"
        Me.Text = "CSV Importer Debug Window"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cTxbLog As System.Windows.Forms.TextBox
    Friend WithEvents cBtnClearLog As System.Windows.Forms.Button
End Class
