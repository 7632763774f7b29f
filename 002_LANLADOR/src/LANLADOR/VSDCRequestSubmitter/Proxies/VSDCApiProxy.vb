Imports System.Net.Http
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports LANLADOR.VSDCRequestSubmitter.Models
Imports Newtonsoft.Json

Namespace LANLADOR.VSDCRequestSubmitter.Proxies
''' <summary>
''' The fiscal processor's HTTP interface: its status, the invoices it signs and the PIN. The
''' certificate whose CN is the seller's name is the client certificate, and every request carries
''' the PAC and the Accept-Language of the settings.
''' </summary>
Public Class VSDCApiProxy
    Private ReadOnly url As String
    Private ReadOnly brojPokusaja As Integer
    Private ReadOnly klijent As HttpClient

    ''' <summary>
    ''' url is "" or the processor's address followed by "/invoices"; a request is tried
    ''' brojPokusaja times before its failure is thrown.
    ''' </summary>
    Public Sub New(url As String, certificateName As String, pac As String, language As String, brojPokusaja As Integer)
        Me.url = url
        Me.brojPokusaja = brojPokusaja
        Dim handler As New HttpClientHandler
        Dim sertifikat As X509Certificate2 = LoadMyCertificate(certificateName)
        If sertifikat IsNot Nothing Then handler.ClientCertificates.Add(sertifikat)
        klijent = New HttpClient(handler)
        klijent.DefaultRequestHeaders.Add("PAC", pac)
        klijent.DefaultRequestHeaders.TryAddWithoutValidation("Accept-Language", language)
    End Sub

    Public Function StatusItakse(adresa As String) As String
        Return Posalji(Function() klijent.GetAsync(adresa & "/status"))
    End Function

    Public Function ExecuteRequest(zahtev As InvoiceRequest) As String
        Return Posalji(Function() klijent.PostAsync(url, New StringContent(JsonConvert.SerializeObject(zahtev), Encoding.UTF8, "application/json")))
    End Function

    Public Function ExecutePIN(pin As String) As String
        Return Posalji(Function() klijent.PostAsync(LPFRAdresa & "/pin", New StringContent(JsonConvert.SerializeObject(pin), Encoding.UTF8, "application/json")))
    End Function

    ''' <summary>
    ''' The certificate in CurrentUser\My whose CN is ime, else Nothing.
    ''' </summary>
    Public Function LoadMyCertificate(ime As String) As X509Certificate2
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        Try
            For Each sertifikat As X509Certificate2 In store.Certificates
                If sertifikat.GetNameInfo(X509NameType.SimpleName, False) = ime Then Return sertifikat
            Next
            Return Nothing
        Finally
            store.Close()
        End Try
    End Function

    ''' <summary>
    ''' The reply's body whatever its status, so that the processor's own errors reach the caller;
    ''' only a processor that can't be reached throws.
    ''' </summary>
    Private Function Posalji(zahtev As Func(Of Task(Of HttpResponseMessage))) As String
        For pokusaj As Integer = 1 To brojPokusaja
            Try
                Return zahtev().GetAwaiter().GetResult().Content.ReadAsStringAsync().GetAwaiter().GetResult()
            Catch ex As Exception When pokusaj < brojPokusaja
            End Try
        Next
        Return ""
    End Function
End Class
End Namespace
