Namespace LANLADOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmPodesavanjePinKod
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
		Me.btnOdustani = New System.Windows.Forms.Button()
		Me.btnOk = New System.Windows.Forms.Button()
		Me.txtPin = New System.Windows.Forms.TextBox()
		Me.lbl1 = New System.Windows.Forms.Label()
		Me.chkPinKod = New System.Windows.Forms.CheckBox()
		Me.SuspendLayout()
		'
		'btnOdustani
		'
		Me.btnOdustani.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnOdustani.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnOdustani.Location = New System.Drawing.Point(142, 73)
		Me.btnOdustani.Name = "btnOdustani"
		Me.btnOdustani.Size = New System.Drawing.Size(80, 31)
		Me.btnOdustani.TabIndex = 6
		Me.btnOdustani.Text = "Odustani"
		Me.btnOdustani.UseVisualStyleBackColor = True
		'
		'btnOk
		'
		Me.btnOk.Font = New System.Drawing.Font("Calibri", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.btnOk.Location = New System.Drawing.Point(61, 73)
		Me.btnOk.Name = "btnOk"
		Me.btnOk.Size = New System.Drawing.Size(75, 31)
		Me.btnOk.TabIndex = 5
		Me.btnOk.Text = "OK"
		Me.btnOk.UseVisualStyleBackColor = True
		'
		'txtPin
		'
		Me.txtPin.Font = New System.Drawing.Font("Calibri", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtPin.Location = New System.Drawing.Point(71, 12)
		Me.txtPin.Name = "txtPin"
		Me.txtPin.Size = New System.Drawing.Size(188, 31)
		Me.txtPin.TabIndex = 4
		'
		'lbl1
		'
		Me.lbl1.AutoSize = True
		Me.lbl1.Font = New System.Drawing.Font("Calibri", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.lbl1.Location = New System.Drawing.Point(5, 19)
		Me.lbl1.Name = "lbl1"
		Me.lbl1.Size = New System.Drawing.Size(60, 18)
		Me.lbl1.TabIndex = 7
		Me.lbl1.Text = "Pin kod: "
		Me.lbl1.Visible = False
		'
		'chkPinKod
		'
		Me.chkPinKod.AutoSize = True
		Me.chkPinKod.Location = New System.Drawing.Point(71, 48)
		Me.chkPinKod.Name = "chkPinKod"
		Me.chkPinKod.Size = New System.Drawing.Size(195, 19)
		Me.chkPinKod.TabIndex = 8
		Me.chkPinKod.Text = "Automatsko unošenje pin koda"
		Me.chkPinKod.UseVisualStyleBackColor = True
		'
		'frmPodesavanjePinKod
		'
		Me.AcceptButton = Me.btnOk
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(271, 116)
		Me.Controls.Add(Me.chkPinKod)
		Me.Controls.Add(Me.lbl1)
		Me.Controls.Add(Me.btnOdustani)
		Me.Controls.Add(Me.btnOk)
		Me.Controls.Add(Me.txtPin)
		Me.Font = New System.Drawing.Font("Calibri", 9.75!)
		Me.Name = "frmPodesavanjePinKod"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "Podešavanje pin koda"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub

	Friend WithEvents btnOdustani As Button
	Friend WithEvents btnOk As Button
	Friend WithEvents txtPin As TextBox
	Friend WithEvents lbl1 As Label
	Friend WithEvents chkPinKod As CheckBox
End Class
End Namespace
