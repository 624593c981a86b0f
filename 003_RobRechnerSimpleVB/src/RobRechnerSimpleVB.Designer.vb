<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RobRechnerSimpleVB
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cmdAction = New System.Windows.Forms.Button
        Me.lblStatus = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdEnde = New System.Windows.Forms.Button
        Me.txtComName = New System.Windows.Forms.TextBox
        Me.txtOP1 = New System.Windows.Forms.TextBox
        Me.txtErgebnis = New System.Windows.Forms.TextBox
        Me.txtOP2 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'cmdAction
        '
        Me.cmdAction.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdAction.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAction.Location = New System.Drawing.Point(283, 226)
        Me.cmdAction.Name = "cmdAction"
        Me.cmdAction.Size = New System.Drawing.Size(100, 29)
        Me.cmdAction.TabIndex = 0
        Me.cmdAction.Text = "START"
        Me.cmdAction.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblStatus.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.Location = New System.Drawing.Point(33, 119)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(350, 26)
        Me.lblStatus.TabIndex = 1
        Me.lblStatus.Text = "Wenn Interface OK : ACTION"
        Me.lblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(30, 242)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(193, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Abbruch Interface-Betrieb : ESC-Taste"
        '
        'cmdEnde
        '
        Me.cmdEnde.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEnde.Location = New System.Drawing.Point(283, 191)
        Me.cmdEnde.Name = "cmdEnde"
        Me.cmdEnde.Size = New System.Drawing.Size(100, 29)
        Me.cmdEnde.TabIndex = 3
        Me.cmdEnde.Text = "Abbrechen"
        Me.cmdEnde.UseVisualStyleBackColor = True
        '
        'txtComName
        '
        Me.txtComName.Location = New System.Drawing.Point(159, 196)
        Me.txtComName.Name = "txtComName"
        Me.txtComName.Size = New System.Drawing.Size(99, 21)
        Me.txtComName.TabIndex = 6
        Me.txtComName.Text = "COM4"
        '
        'txtOP1
        '
        Me.txtOP1.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOP1.Location = New System.Drawing.Point(33, 40)
        Me.txtOP1.Name = "txtOP1"
        Me.txtOP1.Size = New System.Drawing.Size(68, 26)
        Me.txtOP1.TabIndex = 7
        Me.txtOP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtErgebnis
        '
        Me.txtErgebnis.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtErgebnis.Location = New System.Drawing.Point(315, 40)
        Me.txtErgebnis.Name = "txtErgebnis"
        Me.txtErgebnis.Size = New System.Drawing.Size(68, 26)
        Me.txtErgebnis.TabIndex = 8
        Me.txtErgebnis.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtOP2
        '
        Me.txtOP2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOP2.Location = New System.Drawing.Point(165, 40)
        Me.txtOP2.Name = "txtOP2"
        Me.txtOP2.Size = New System.Drawing.Size(68, 26)
        Me.txtOP2.TabIndex = 9
        Me.txtOP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Tahoma", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(124, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 18)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "+"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Tahoma", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(263, 42)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(22, 19)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "="
        '
        'RobRechnerSimpleVB
        '
        Me.AcceptButton = Me.cmdAction
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdEnde
        Me.ClientSize = New System.Drawing.Size(414, 290)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtOP2)
        Me.Controls.Add(Me.txtErgebnis)
        Me.Controls.Add(Me.txtOP1)
        Me.Controls.Add(Me.txtComName)
        Me.Controls.Add(Me.cmdEnde)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.cmdAction)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "RobRechnerSimpleVB"
        Me.Text = "RobRechnerSimple : VB2005 - FishFace"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmdAction As System.Windows.Forms.Button
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdEnde As System.Windows.Forms.Button
    Friend WithEvents txtComName As System.Windows.Forms.TextBox
    Friend WithEvents txtOP1 As System.Windows.Forms.TextBox
    Friend WithEvents txtErgebnis As System.Windows.Forms.TextBox
    Friend WithEvents txtOP2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

End Class
