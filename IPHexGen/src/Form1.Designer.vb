<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.txtMGV_IP1 = New System.Windows.Forms.TextBox()
        Me.txtMGV_IP2 = New System.Windows.Forms.TextBox()
        Me.txtMGV_IP3 = New System.Windows.Forms.TextBox()
        Me.txtMGV_IP4 = New System.Windows.Forms.TextBox()
        Me.txtSNM4 = New System.Windows.Forms.TextBox()
        Me.txtSNM3 = New System.Windows.Forms.TextBox()
        Me.txtSNM2 = New System.Windows.Forms.TextBox()
        Me.txtSNM1 = New System.Windows.Forms.TextBox()
        Me.txtROU_IP4 = New System.Windows.Forms.TextBox()
        Me.txtROU_IP3 = New System.Windows.Forms.TextBox()
        Me.txtROU_IP2 = New System.Windows.Forms.TextBox()
        Me.txtROU_IP1 = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtMGV_IP1
        '
        Me.txtMGV_IP1.Location = New System.Drawing.Point(168, 51)
        Me.txtMGV_IP1.Name = "txtMGV_IP1"
        Me.txtMGV_IP1.Size = New System.Drawing.Size(32, 20)
        Me.txtMGV_IP1.TabIndex = 0
        '
        'txtMGV_IP2
        '
        Me.txtMGV_IP2.Location = New System.Drawing.Point(206, 51)
        Me.txtMGV_IP2.Name = "txtMGV_IP2"
        Me.txtMGV_IP2.Size = New System.Drawing.Size(32, 20)
        Me.txtMGV_IP2.TabIndex = 1
        '
        'txtMGV_IP3
        '
        Me.txtMGV_IP3.Location = New System.Drawing.Point(244, 51)
        Me.txtMGV_IP3.Name = "txtMGV_IP3"
        Me.txtMGV_IP3.Size = New System.Drawing.Size(32, 20)
        Me.txtMGV_IP3.TabIndex = 2
        '
        'txtMGV_IP4
        '
        Me.txtMGV_IP4.Location = New System.Drawing.Point(282, 51)
        Me.txtMGV_IP4.Name = "txtMGV_IP4"
        Me.txtMGV_IP4.Size = New System.Drawing.Size(32, 20)
        Me.txtMGV_IP4.TabIndex = 3
        '
        'txtSNM4
        '
        Me.txtSNM4.Location = New System.Drawing.Point(282, 77)
        Me.txtSNM4.Name = "txtSNM4"
        Me.txtSNM4.Size = New System.Drawing.Size(32, 20)
        Me.txtSNM4.TabIndex = 7
        '
        'txtSNM3
        '
        Me.txtSNM3.Location = New System.Drawing.Point(244, 77)
        Me.txtSNM3.Name = "txtSNM3"
        Me.txtSNM3.Size = New System.Drawing.Size(32, 20)
        Me.txtSNM3.TabIndex = 6
        '
        'txtSNM2
        '
        Me.txtSNM2.Location = New System.Drawing.Point(206, 77)
        Me.txtSNM2.Name = "txtSNM2"
        Me.txtSNM2.Size = New System.Drawing.Size(32, 20)
        Me.txtSNM2.TabIndex = 5
        '
        'txtSNM1
        '
        Me.txtSNM1.Location = New System.Drawing.Point(168, 77)
        Me.txtSNM1.Name = "txtSNM1"
        Me.txtSNM1.Size = New System.Drawing.Size(32, 20)
        Me.txtSNM1.TabIndex = 4
        '
        'txtROU_IP4
        '
        Me.txtROU_IP4.Location = New System.Drawing.Point(282, 103)
        Me.txtROU_IP4.Name = "txtROU_IP4"
        Me.txtROU_IP4.Size = New System.Drawing.Size(32, 20)
        Me.txtROU_IP4.TabIndex = 11
        '
        'txtROU_IP3
        '
        Me.txtROU_IP3.Location = New System.Drawing.Point(244, 103)
        Me.txtROU_IP3.Name = "txtROU_IP3"
        Me.txtROU_IP3.Size = New System.Drawing.Size(32, 20)
        Me.txtROU_IP3.TabIndex = 10
        '
        'txtROU_IP2
        '
        Me.txtROU_IP2.Location = New System.Drawing.Point(206, 103)
        Me.txtROU_IP2.Name = "txtROU_IP2"
        Me.txtROU_IP2.Size = New System.Drawing.Size(32, 20)
        Me.txtROU_IP2.TabIndex = 9
        '
        'txtROU_IP1
        '
        Me.txtROU_IP1.Location = New System.Drawing.Point(168, 103)
        Me.txtROU_IP1.Name = "txtROU_IP1"
        Me.txtROU_IP1.Size = New System.Drawing.Size(32, 20)
        Me.txtROU_IP1.TabIndex = 8
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(37, 54)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "MGV101 IP address"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(37, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Subnetmask"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(37, 106)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Router IP address"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(40, 155)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(127, 30)
        Me.Button1.TabIndex = 15
        Me.Button1.Text = "Generate Hex file"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(37, 21)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(321, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Create Intel HEX file to upload IP settings into EEPROM (MGV101)"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(688, 262)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtROU_IP4)
        Me.Controls.Add(Me.txtROU_IP3)
        Me.Controls.Add(Me.txtROU_IP2)
        Me.Controls.Add(Me.txtROU_IP1)
        Me.Controls.Add(Me.txtSNM4)
        Me.Controls.Add(Me.txtSNM3)
        Me.Controls.Add(Me.txtSNM2)
        Me.Controls.Add(Me.txtSNM1)
        Me.Controls.Add(Me.txtMGV_IP4)
        Me.Controls.Add(Me.txtMGV_IP3)
        Me.Controls.Add(Me.txtMGV_IP2)
        Me.Controls.Add(Me.txtMGV_IP1)
        Me.Name = "Form1"
        Me.Text = "Create Intel HEX file"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtMGV_IP1 As System.Windows.Forms.TextBox
    Friend WithEvents txtMGV_IP2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMGV_IP3 As System.Windows.Forms.TextBox
    Friend WithEvents txtMGV_IP4 As System.Windows.Forms.TextBox
    Friend WithEvents txtSNM4 As System.Windows.Forms.TextBox
    Friend WithEvents txtSNM3 As System.Windows.Forms.TextBox
    Friend WithEvents txtSNM2 As System.Windows.Forms.TextBox
    Friend WithEvents txtSNM1 As System.Windows.Forms.TextBox
    Friend WithEvents txtROU_IP4 As System.Windows.Forms.TextBox
    Friend WithEvents txtROU_IP3 As System.Windows.Forms.TextBox
    Friend WithEvents txtROU_IP2 As System.Windows.Forms.TextBox
    Friend WithEvents txtROU_IP1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
