' Stand-in for Telerik.Web.UI, which no registry here serves: the barcode renders a QR code of its
' Text as inline SVG, handing the encoding on to the QRCoder package. Only the members the page
' calls.

Namespace Telerik.Web.UI

    Public Enum BarcodeType
        QRCode
    End Enum

    Public Enum BarcodeOutputType
        SVG_VML
    End Enum

    Public Class RadBarcode
        Inherits WebControl

        Public Property Type As BarcodeType
        Public Property OutputType As BarcodeOutputType

        ' Text and settings are kept in view state, so the code still shows after a later postback.
        Public Property Text As String
            Get
                Return CStr(ViewState("Text"))
            End Get
            Set(ByVal value As String)
                ViewState("Text") = value
            End Set
        End Property

        Public ReadOnly Property QRCodeSettings As Barcode.QRCodeSettings
            Get
                ' Set again on each use, so that changes made once view state is tracked are saved.
                Dim settings As Barcode.QRCodeSettings = If(CType(ViewState("QRCodeSettings"), Barcode.QRCodeSettings), New Barcode.QRCodeSettings())
                ViewState("QRCodeSettings") = settings
                Return settings
            End Get
        End Property

        Protected Overrides ReadOnly Property TagKey As HtmlTextWriterTag
            Get
                Return HtmlTextWriterTag.Div
            End Get
        End Property

        Protected Overrides Sub RenderContents(ByVal writer As HtmlTextWriter)
            Dim level = CType([Enum].Parse(GetType(QRCodeGenerator.ECCLevel), QRCodeSettings.ErrorCorrectionLevel.ToString()), QRCodeGenerator.ECCLevel)
            Using generator As New QRCodeGenerator(), data = generator.CreateQrCode(Text, level, False, False, QRCodeGenerator.EciMode.Default, QRCodeSettings.Version), svg As New SvgQRCode(data)
                writer.Write(svg.GetGraphic(QRCodeSettings.DotSize, "#000000", "#FFFFFF", True, SvgQRCode.SizingMode.ViewBoxAttribute, Nothing))
            End Using
        End Sub
    End Class

End Namespace

Namespace Telerik.Web.UI.Barcode

    <Serializable>
    Public Class QRCodeSettings
        Public Property ErrorCorrectionLevel As Modes.ErrorCorrectionLevel
        Public Property Mode As Modes.CodeMode
        Public Property Version As Integer
        Public Property DotSize As Integer
    End Class

End Namespace

Namespace Telerik.Web.UI.Barcode.Modes

    Public Enum ErrorCorrectionLevel
        M
    End Enum

    ''' <summary>Auto leaves the choice of encoding mode to QRCoder.</summary>
    Public Enum CodeMode
        Auto
    End Enum

End Namespace
