' Defines the invoice kinds, sale or refund direction, and payment methods used by receipt
' printing.
Namespace LANLADOR.VSDCRequestSubmitter.Models
Public Enum InvoiceType
  Normal
  ProForma
  Copy
  Training
  Advance
End Enum

Public Enum TransactionType
  Sale
  Refund
End Enum

Public Enum PaymentType
  Other
  Cash
  Card
  Check
  WireTransfer
  Voucher
  MobileMoney
End Enum
End Namespace
