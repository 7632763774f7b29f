Namespace LANLADOR
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkStampajLogo As CheckBox
    Friend WithEvents Button2 As Button
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents btnIzaberiA4 As Button
    Friend WithEvents picBoxLogoA4 As PictureBox
    Friend WithEvents btnUmanjiA4 As Button
    Friend WithEvents btnUvecajA4 As Button
    Friend WithEvents lblRezolucijaA4 As Label
    Friend WithEvents lblRezolucijaTermal As Label
    Friend WithEvents btnSmanjiTermal As Button
    Friend WithEvents btnUvecajTermal As Button
    Friend WithEvents chkCentriraj As CheckBox
    Friend WithEvents txtCertificateName As ComboBox
    Friend WithEvents chkTest As CheckBox
    Friend WithEvents Label13 As Label
    Friend WithEvents cmbA4Stampac As ComboBox
    Friend WithEvents btnKopirajUKlipobord As Button
    Friend WithEvents txtUkupno As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents Id As DataGridViewTextBoxColumn
    Friend WithEvents Datum As DataGridViewTextBoxColumn
    Friend WithEvents Porez As DataGridViewTextBoxColumn
    Friend WithEvents Iznos As DataGridViewTextBoxColumn
    Friend WithEvents QR As DataGridViewTextBoxColumn
    Friend WithEvents QRURL As DataGridViewTextBoxColumn
    Friend WithEvents VrstaRacuna As DataGridViewTextBoxColumn
End Class
End Namespace
