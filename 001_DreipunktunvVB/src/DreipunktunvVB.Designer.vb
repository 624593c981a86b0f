Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DreipunktunvVB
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
        Me.cmdAction = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmdEnde = New System.Windows.Forms.Button()
        Me.txtComName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.numSollWert = New System.Windows.Forms.NumericUpDown()
        Me.lblIstwert = New System.Windows.Forms.Label()
        CType(Me.numSollWert, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdAction
        '
        Me.cmdAction.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAction.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAction.Location = New System.Drawing.Point(290, 163)
        Me.cmdAction.Name = "cmdAction"
        Me.cmdAction.Size = New System.Drawing.Size(100, 29)
        Me.cmdAction.TabIndex = 0
        Me.cmdAction.Text = "ACTION"
        Me.cmdAction.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(34, 30)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(356, 26)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Wenn Interface OK : ACTION"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(31, 179)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(193, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Abbruch Interface-Betrieb : ESC-Taste"
        '
        'cmdEnde
        '
        Me.cmdEnde.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEnde.Location = New System.Drawing.Point(290, 128)
        Me.cmdEnde.Name = "cmdEnde"
        Me.cmdEnde.Size = New System.Drawing.Size(100, 29)
        Me.cmdEnde.TabIndex = 3
        Me.cmdEnde.Text = "Abbrechen"
        Me.cmdEnde.UseVisualStyleBackColor = True
        '
        'txtComName
        '
        Me.txtComName.Location = New System.Drawing.Point(290, 94)
        Me.txtComName.Name = "txtComName"
        Me.txtComName.Size = New System.Drawing.Size(99, 21)
        Me.txtComName.TabIndex = 6
        Me.txtComName.Text = "COM4"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(31, 99)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 18)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Sollwert"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(31, 139)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 18)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Istwert"
        '
        'numSollWert
        '
        Me.numSollWert.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.numSollWert.Increment = New Decimal(New Integer() {100, 0, 0, 0})
        Me.numSollWert.Location = New System.Drawing.Point(132, 91)
        Me.numSollWert.Maximum = New Decimal(New Integer() {2500, 0, 0, 0})
        Me.numSollWert.Minimum = New Decimal(New Integer() {250, 0, 0, 0})
        Me.numSollWert.Name = "numSollWert"
        Me.numSollWert.Size = New System.Drawing.Size(84, 26)
        Me.numSollWert.TabIndex = 9
        Me.numSollWert.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numSollWert.Value = New Decimal(New Integer() {250, 0, 0, 0})
        '
        'lblIstwert
        '
        Me.lblIstwert.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblIstwert.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblIstwert.Location = New System.Drawing.Point(146, 134)
        Me.lblIstwert.Name = "lblIstwert"
        Me.lblIstwert.Size = New System.Drawing.Size(70, 29)
        Me.lblIstwert.TabIndex = 10
        Me.lblIstwert.Text = "0"
        Me.lblIstwert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DreipunktunvVB
        '
        Me.AcceptButton = Me.cmdAction
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEnde
        Me.ClientSize = New System.Drawing.Size(418, 228)
        Me.Controls.Add(Me.lblIstwert)
        Me.Controls.Add(Me.numSollWert)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtComName)
        Me.Controls.Add(Me.cmdEnde)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdAction)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "DreipunktunvVB"
        Me.Text = "Dreipunktregelung mit  FishFaceTX.DLL - VB  Version"
        CType(Me.numSollWert, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdAction As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdEnde As System.Windows.Forms.Button
    Friend WithEvents txtComName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents numSollWert As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblIstwert As System.Windows.Forms.Label

End Class
