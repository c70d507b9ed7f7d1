<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtRuleFile = New System.Windows.Forms.TextBox()
        Me.BtnInputs = New System.Windows.Forms.Button()
        Me.BtnTransitions = New System.Windows.Forms.Button()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'TxtRuleFile
        '
        Me.TxtRuleFile.Location = New System.Drawing.Point(130, 12)
        Me.TxtRuleFile.Name = "TxtRuleFile"
        Me.TxtRuleFile.Size = New System.Drawing.Size(442, 20)
        Me.TxtRuleFile.TabIndex = 1
        '
        'BtnInputs
        '
        Me.BtnInputs.Location = New System.Drawing.Point(12, 45)
        Me.BtnInputs.Name = "BtnInputs"
        Me.BtnInputs.Size = New System.Drawing.Size(270, 28)
        Me.BtnInputs.TabIndex = 2
        Me.BtnInputs.UseVisualStyleBackColor = True
        '
        'BtnTransitions
        '
        Me.BtnTransitions.Location = New System.Drawing.Point(302, 45)
        Me.BtnTransitions.Name = "BtnTransitions"
        Me.BtnTransitions.Size = New System.Drawing.Size(270, 28)
        Me.BtnTransitions.TabIndex = 3
        Me.BtnTransitions.UseVisualStyleBackColor = True
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(12, 85)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TextBox1.Size = New System.Drawing.Size(560, 260)
        Me.TextBox1.TabIndex = 4
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 357)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.BtnTransitions)
        Me.Controls.Add(Me.BtnInputs)
        Me.Controls.Add(Me.TxtRuleFile)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FrmMain"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtRuleFile As System.Windows.Forms.TextBox
    Friend WithEvents BtnInputs As System.Windows.Forms.Button
    Friend WithEvents BtnTransitions As System.Windows.Forms.Button
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
End Class
