' Stand-in for Telerik UI for ASP.NET AJAX: the button and the QR barcode.
Namespace Telerik.Web.UI

    ''' <summary>
    ''' A submit button with its Text, ToolTip and Click event.
    ''' </summary>
    Public Class RadButton
        Inherits Button
    End Class

    Public Enum BarcodeType
        QRCode
    End Enum

    ''' <summary>
    ''' Renders the QR code of its Text as a PNG image of its width and height, or nothing while Text
    ''' is empty.
    ''' </summary>
    Public Class RadBarcode
        Inherits Image

        Public Property Type As BarcodeType

        Public Property Text As String
            Get
                Return CStr(If(ViewState("Text"), ""))
            End Get
            Set(value As String)
                ViewState("Text") = value
            End Set
        End Property

        Protected Overrides Sub Render(writer As HtmlTextWriter)
            If Text = "" Then Return
            Using generator As New QRCodeGenerator(), data As QRCodeData = generator.CreateQrCode(Text, QRCodeGenerator.ECCLevel.M)
                ImageUrl = "data:image/png;base64," & Convert.ToBase64String(New PngByteQRCode(data).GetGraphic(5))
            End Using
            MyBase.Render(writer)
        End Sub
    End Class

End Namespace
