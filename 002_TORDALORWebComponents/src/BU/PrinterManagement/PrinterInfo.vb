' Holds one printer's name with two flags, Printable and Limitation, each exposed through a
' property that reads and writes its backing field directly.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient

Namespace BU.PrinterManagement

    Public Class PrinterInfo

#Region "Declarations"
        ''' <summary>
        ''' These initial values make a new instance read as an unnamed printer that is neither
        ''' printable nor limited until its properties are set.
        ''' </summary>
        Private strPrinterName As String = ""
        Private blnPrintable As Boolean = False
        Private blnLimitation As Boolean = False
#End Region

        Public Property PrinterName() As String
            Get
                Return strPrinterName
            End Get
            Set(ByVal Value As String)
                strPrinterName = Value
            End Set
        End Property

        Public Property Printable() As Boolean
            Get
                Return blnPrintable
            End Get
            Set(ByVal Value As Boolean)
                blnPrintable = Value
            End Set
        End Property

        Public Property Limitation() As Boolean
            Get
                Return blnLimitation
            End Get
            Set(ByVal Value As Boolean)
                blnLimitation = Value
            End Set
        End Property

    End Class

End Namespace
