Namespace LANLADOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPinKod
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
        Me.txtPin = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.btnOdustani = New System.Windows.Forms.Button()
        Me.lblPreostaloPokusaja = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'txtPin
        '
        Me.txtPin.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPin.Location = New System.Drawing.Point(12, 14)
        Me.txtPin.Name = "txtPin"
        Me.txtPin.Size = New System.Drawing.Size(132, 31)
        Me.txtPin.TabIndex = 0
        Me.txtPin.UseSystemPasswordChar = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(150, 14)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 31)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "OK"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'lbl1
        '
        Me.lbl1.AutoSize = True
        Me.lbl1.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl1.Location = New System.Drawing.Point(130, 65)
        Me.lbl1.Name = "lbl1"
        Me.lbl1.Size = New System.Drawing.Size(132, 18)
        Me.lbl1.TabIndex = 2
        Me.lbl1.Text = "Preostalo pokušaja: "
        Me.lbl1.Visible = False
        '
        'btnOdustani
        '
        Me.btnOdustani.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOdustani.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOdustani.Location = New System.Drawing.Point(231, 14)
        Me.btnOdustani.Name = "btnOdustani"
        Me.btnOdustani.Size = New System.Drawing.Size(80, 31)
        Me.btnOdustani.TabIndex = 3
        Me.btnOdustani.Text = "Odustani"
        Me.btnOdustani.UseVisualStyleBackColor = True
        '
        'lblPreostaloPokusaja
        '
        Me.lblPreostaloPokusaja.AutoSize = True
        Me.lblPreostaloPokusaja.Font = New System.Drawing.Font("Calibri", 11.25!)
        Me.lblPreostaloPokusaja.ForeColor = System.Drawing.Color.Red
        Me.lblPreostaloPokusaja.Location = New System.Drawing.Point(263, 65)
        Me.lblPreostaloPokusaja.Name = "lblPreostaloPokusaja"
        Me.lblPreostaloPokusaja.Size = New System.Drawing.Size(0, 18)
        Me.lblPreostaloPokusaja.TabIndex = 4
        Me.lblPreostaloPokusaja.Visible = False
        '
        'frmPinKod
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnOdustani
        Me.ClientSize = New System.Drawing.Size(323, 91)
        Me.Controls.Add(Me.lblPreostaloPokusaja)
        Me.Controls.Add(Me.btnOdustani)
        Me.Controls.Add(Me.lbl1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.txtPin)
        Me.Font = New System.Drawing.Font("Calibri", 9.75!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmPinKod"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pin kod"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPin As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lbl1 As System.Windows.Forms.Label
    Friend WithEvents btnOdustani As System.Windows.Forms.Button
    Friend WithEvents lblPreostaloPokusaja As System.Windows.Forms.Label
End Class
End Namespace
