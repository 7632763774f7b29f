' Declares the data holders that the request submitter fills in and reads back. InvoiceRequest
' collects the invoice header, a list of Payment entries and a list of Item entries. Root is a
' flat record of strings, counters and amounts, and it nests TaxItem and ModelState lists. None of
' the classes validates or computes anything, except that Payment rounds each amount it is given.
' Because the classes keep no state in common, any of them can be created on its own and filled in
' any order.
Imports System.Net.Http
Imports System.Net.Http.Formatting
Imports System.Net.Http.Headers
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports System.Data.SQLite
Imports QRCoder
Namespace LANLADOR.VSDCRequestSubmitter.Models
''' <summary>
''' One tax line of Root.taxItems. Amount and rate are separate Doubles, so nothing here derives one
''' from the other or checks that they agree. Because they are floating point, sums of many amounts
''' can drift in the last digits.
''' </summary>
Public Class TaxItem
    Public Property categoryType() As Integer
        Get
            Return m_categoryType
        End Get
        Set(value As Integer)
            m_categoryType = value
        End Set
    End Property
    Private m_categoryType As Integer

    Public Property label() As String
        Get
            Return m_label
        End Get
        Set(value As String)
            m_label = value
        End Set
    End Property
    Private m_label As String

    Public Property amount() As Double
        Get
            Return m_amount
        End Get
        Set(value As Double)
            m_amount = value
        End Set
    End Property
    Private m_amount As Double

    Public Property rate() As Double
        Get
            Return m_rate
        End Get
        Set(value As Double)
            m_rate = value
        End Set
    End Property
    Private m_rate As Double

    Public Property categoryName() As String
        Get
            Return m_categoryName
        End Get
        Set(value As String)
            m_categoryName = value
        End Set
    End Property
    Private m_categoryName As String
End Class
''' <summary>
''' Pairs a property name with the error texts reported for it. The errors list is not created by
''' the class, so it stays Nothing until a list is assigned.
''' </summary>
Public Class ModelState
    ''' <summary>
    ''' The brackets are needed because Property is a reserved word in Visual Basic.
    ''' </summary>
    Public Property [property]() As String
        Get
            Return m_property
        End Get
        Set(value As String)
            m_property = value
        End Set
    End Property
    Private m_property As String

    Public Property errors() As List(Of String)
        Get
            Return m_errors
        End Get
        Set(value As List(Of String))
            m_errors = value
        End Set
    End Property
    Private m_errors As List(Of String)
End Class
''' <summary>
''' Root uses the same explicit backing-field pattern as TaxItem, so each getter and setter passes
''' the value through unchanged. Unlike InvoiceRequest, its collection properties taxItems and
''' modelState are not created up front, so they read as Nothing until assigned.
''' </summary>
Public Class Root
    Public Property requestedBy() As String
        Get
            Return m_requestedBy
        End Get
        Set(value As String)
            m_requestedBy = value
        End Set
    End Property
    Private m_requestedBy As String

    ''' <summary>
    ''' DateTime is a value type, so a Root whose time was never set reads DateTime.MinValue rather
    ''' than Nothing.
    ''' </summary>
    Public Property sdcDateTime() As DateTime
        Get
            Return m_sdcDateTime
        End Get
        Set(value As DateTime)
            m_sdcDateTime = value
        End Set
    End Property
    Private m_sdcDateTime As DateTime

    ''' <summary>
    ''' The invoice counter and its extension are kept as strings, while totalCounter and
    ''' transactionTypeCounter below are Integers.
    ''' </summary>
    Public Property invoiceCounter() As String
        Get
            Return m_invoiceCounter
        End Get
        Set(value As String)
            m_invoiceCounter = value
        End Set
    End Property
    Private m_invoiceCounter As String

    Public Property invoiceCounterExtension() As String
        Get
            Return m_invoiceCounterExtension
        End Get
        Set(value As String)
            m_invoiceCounterExtension = value
        End Set
    End Property
    Private m_invoiceCounterExtension As String

    Public Property invoiceNumber() As String
        Get
            Return m_invoiceNumber
        End Get
        Set(value As String)
            m_invoiceNumber = value
        End Set
    End Property
    Private m_invoiceNumber As String

    Public Property taxItems() As List(Of TaxItem)
        Get
            Return m_taxItems
        End Get
        Set(value As List(Of TaxItem))
            m_taxItems = value
        End Set
    End Property
    Private m_taxItems As List(Of TaxItem)

    Public Property verificationUrl() As String
        Get
            Return m_verificationUrl
        End Get
        Set(value As String)
            m_verificationUrl = value
        End Set
    End Property
    Private m_verificationUrl As String

    Public Property verificationQRCode() As String
        Get
            Return m_verificationQRCode
        End Get
        Set(value As String)
            m_verificationQRCode = value
        End Set
    End Property
    Private m_verificationQRCode As String

    Public Property journal() As String
        Get
            Return m_journal
        End Get
        Set(value As String)
            m_journal = value
        End Set
    End Property
    Private m_journal As String

    Public Property messages() As String
        Get
            Return m_messages
        End Get
        Set(value As String)
            m_messages = value
        End Set
    End Property
    Private m_messages As String

    Public Property signedBy() As String
        Get
            Return m_signedBy
        End Get
        Set(value As String)
            m_signedBy = value
        End Set
    End Property
    Private m_signedBy As String

    Public Property encryptedInternalData() As String
        Get
            Return m_encryptedInternalData
        End Get
        Set(value As String)
            m_encryptedInternalData = value
        End Set
    End Property
    Private m_encryptedInternalData As String

    Public Property signature() As String
        Get
            Return m_signature
        End Get
        Set(value As String)
            m_signature = value
        End Set
    End Property
    Private m_signature As String

    Public Property totalCounter() As Integer
        Get
            Return m_totalCounter
        End Get
        Set(value As Integer)
            m_totalCounter = value
        End Set
    End Property
    Private m_totalCounter As Integer

    Public Property transactionTypeCounter() As Integer
        Get
            Return m_transactionTypeCounter
        End Get
        Set(value As Integer)
            m_transactionTypeCounter = value
        End Set
    End Property
    Private m_transactionTypeCounter As Integer

    ''' <summary>
    ''' The total is a Double and is stored as given, without rounding, unlike Payment.Amount.
    ''' </summary>
    Public Property totalAmount() As Double
        Get
            Return m_totalAmount
        End Get
        Set(value As Double)
            m_totalAmount = value
        End Set
    End Property
    Private m_totalAmount As Double

    Public Property taxGroupRevision() As Integer
        Get
            Return m_taxGroupRevision
        End Get
        Set(value As Integer)
            m_taxGroupRevision = value
        End Set
    End Property
    Private m_taxGroupRevision As Integer

    Public Property businessName() As String
        Get
            Return m_businessName
        End Get
        Set(value As String)
            m_businessName = value
        End Set
    End Property
    Private m_businessName As String

    Public Property tin() As String
        Get
            Return m_tin
        End Get
        Set(value As String)
            m_tin = value
        End Set
    End Property
    Private m_tin As String

    Public Property locationName() As String
        Get
            Return m_locationName
        End Get
        Set(value As String)
            m_locationName = value
        End Set
    End Property
    Private m_locationName As String

    Public Property address() As String
        Get
            Return m_address
        End Get
        Set(value As String)
            m_address = value
        End Set
    End Property
    Private m_address As String

    Public Property district() As String
        Get
            Return m_district
        End Get
        Set(value As String)
            m_district = value
        End Set
    End Property
    Private m_district As String

    Public Property mrc() As String
        Get
            Return m_mrc
        End Get
        Set(value As String)
            m_mrc = value
        End Set
    End Property
    Private m_mrc As String

    Public Property message() As String
        Get
            Return m_message
        End Get
        Set(value As String)
            m_message = value
        End Set
    End Property
    Private m_message As String

    ''' <summary>
    ''' A list, so a single Root can carry error entries for several properties at once.
    ''' </summary>
    Public Property modelState() As List(Of ModelState)
        Get
            Return m_modelState
        End Get
        Set(value As List(Of ModelState))
            m_modelState = value
        End Set
    End Property
    Private m_modelState As List(Of ModelState)
End Class
''' <summary>
''' The dates and the two enum-typed fields are Nullable, so a value that was never set can be told
''' apart from the enum's zero member or a default date.
''' </summary>
Public Class InvoiceRequest

    Public Property DateAndTimeOfIssue As Nullable(Of Date)
    Public Property Cashier As String
    Public Property BuyerId As String
    Public Property BuyerCostCenterId As String
    Public Property InvoiceType As Nullable(Of InvoiceType)
    Public Property TransactionType As Nullable(Of TransactionType)
    ''' <summary>
    ''' As New gives every InvoiceRequest an empty list at construction, so callers can Add payments
    ''' at once without a null check. The setter can still replace the list with Nothing.
    ''' </summary>
    Public Property Payment As New List(Of Payment)
    Public Property InvoiceNumber As String
    Public Property ReferentDocumentNumber As String
    Public Property ReferentDocumentDT As Nullable(Of Date)
    ''' <summary>
    ''' Like Payment, this list is created empty with the object, so items can be appended directly.
    ''' </summary>
    Public Property Items As New List(Of Item)
End Class
''' <summary>
''' Keeps a payment amount already rounded, so later reads never see more than four decimal places.
''' </summary>
Public Class Payment
    Private _amount As Decimal

    Public Property Amount As Decimal
        Get
            Return _amount
        End Get
        Set(value As Decimal)
            ' Decimal Math.Round with two arguments rounds half to even. For example, 1.23455
            ' becomes 1.2346, 1.23445 becomes 1.2344, and 10.5 is kept as 10.5. Because the value
            ' is rounded as it is stored, the unrounded input cannot be recovered from the
            ' property.
            _amount = Math.Round(value, 4)
        End Set
    End Property

    ''' <summary>
    ''' Auto-implemented property, so the payment type is stored as given, without the rounding
    ''' applied to the amount.
    ''' </summary>
    Public Property PaymentType As PaymentType
End Class
End Namespace
