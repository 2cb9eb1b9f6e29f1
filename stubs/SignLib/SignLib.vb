' Sustituto de SignLib, la biblioteca con licencia que firma PDFs, que no se puede obtener
' aquí. Solo tiene los miembros que llama RenmeVex. Ninguna clave de licencia es válida en
' este equipo, así que la firma siempre se rechaza.
Imports System.Drawing
Imports System.Security.Cryptography.X509Certificates

Namespace Global.SignLib
    Public Enum HashAlgorithm
        Sha1
        Sha256
        Sha512
    End Enum

    Public Enum PdfSignatureStandard
        Cms
        Cades
    End Enum

    Public Enum PadesLtvLevel
        None
        Lt
        Lta
    End Enum
End Namespace

Namespace Global.SignLib.Pdf
    Public Enum SignaturePosition
        TopLeft
        TopMiddle
        TopRight
        BottomLeft
        BottomMiddle
        BottomRight
    End Enum

    Public Class PdfSignature
        Private documento As String

        Public Sub New(claveLicencia As String)
        End Sub

        Public Property HashAlgorithm As SignLib.HashAlgorithm
        Public Property SignatureStandard As SignLib.PdfSignatureStandard
        Public Property PadesLtvLevel As SignLib.PadesLtvLevel
        Public Property SignaturePosition As SignaturePosition
        Public Property SignatureAdvancedPosition As Rectangle
        Public Property SignatureAppearsOnAllPages As Boolean
        Public Property SignaturePage As Integer
        Public Property SigningReason As String
        Public Property SigningLocation As String
        Public Property VisibleSignature As Boolean
        Public Property DigitalSignatureCertificate As X509Certificate2

        Public Sub LoadPdfDocument(ruta As String)
            documento = ruta
        End Sub

        Public Function ApplyDigitalSignature() As Byte()
            Throw New InvalidOperationException("SignLib: licencia no válida, no se puede firmar " & documento)
        End Function
    End Class
End Namespace
