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
        Me.components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbDefault = New System.Windows.Forms.Label()
        Me.lbScanned = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbWorkCenter = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ProcessOrderValue = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lbStatus = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.SerialPort1 = New System.IO.Ports.SerialPort(Me.components)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 145)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(196, 50)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "CURRENT ITEM CODE :"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbDefault
        '
        Me.lbDefault.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbDefault.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbDefault.Location = New System.Drawing.Point(213, 145)
        Me.lbDefault.Name = "lbDefault"
        Me.lbDefault.Size = New System.Drawing.Size(328, 50)
        Me.lbDefault.TabIndex = 1
        Me.lbDefault.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbScanned
        '
        Me.lbScanned.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbScanned.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbScanned.Location = New System.Drawing.Point(213, 207)
        Me.lbScanned.Name = "lbScanned"
        Me.lbScanned.Size = New System.Drawing.Size(328, 50)
        Me.lbScanned.TabIndex = 3
        Me.lbScanned.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(11, 207)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(196, 50)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "SCANNED :"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lbWorkCenter
        '
        Me.lbWorkCenter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbWorkCenter.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbWorkCenter.Location = New System.Drawing.Point(213, 23)
        Me.lbWorkCenter.Name = "lbWorkCenter"
        Me.lbWorkCenter.Size = New System.Drawing.Size(328, 50)
        Me.lbWorkCenter.TabIndex = 6
        Me.lbWorkCenter.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(11, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(196, 50)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "WORK CENTER :"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ProcessOrderValue
        '
        Me.ProcessOrderValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ProcessOrderValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProcessOrderValue.Location = New System.Drawing.Point(213, 82)
        Me.ProcessOrderValue.Name = "ProcessOrderValue"
        Me.ProcessOrderValue.Size = New System.Drawing.Size(328, 50)
        Me.ProcessOrderValue.TabIndex = 8
        Me.ProcessOrderValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(11, 82)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(196, 50)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "PROCESS ORDER :"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(403, 418)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 9
        Me.Button1.Text = "Refresh"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lbStatus
        '
        Me.lbStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbStatus.Location = New System.Drawing.Point(213, 295)
        Me.lbStatus.Name = "lbStatus"
        Me.lbStatus.Size = New System.Drawing.Size(328, 75)
        Me.lbStatus.TabIndex = 10
        Me.lbStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(11, 295)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(196, 75)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "STATUS :"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(578, 467)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lbStatus)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ProcessOrderValue)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lbWorkCenter)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbScanned)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lbDefault)
        Me.Controls.Add(Me.Label1)
        Me.Name = "Form1"
        Me.Text = "TalviNor"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents lbDefault As Label
    Friend WithEvents lbScanned As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents lbWorkCenter As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents ProcessOrderValue As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Button1 As Button
    Friend WithEvents lbStatus As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents SerialPort1 As System.IO.Ports.SerialPort
End Class
