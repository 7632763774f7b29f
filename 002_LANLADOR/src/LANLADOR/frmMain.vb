Imports System.Net.Http
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports MySql.Data.MySqlClient
Imports Newtonsoft.Json
Imports QRCoder
Imports System.IO.Ports
Imports System.Security.Cryptography
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates

Namespace LANLADOR
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Invoice request model held at form level, so its value survives between event handlers of
    ''' this form.
    ''' </summary>
    Private invoiceRequest As InvoiceRequest
    ''' <summary>
    ''' MySQL connection kept as a private field, reachable from every member of this partial class.
    ''' </summary>
    Private mysqlconn As MySqlConnection
    Private LicencaPodaci As modelLicenca
    ''' <summary>
    ''' Container the Windows Forms designer uses for non-visual components owned by this form.
    ''' </summary>
    Private components As System.ComponentModel.IContainer

End Class
End Namespace
