' Read-write contract for the identification area: three label and text line pairs, plus a local
' file path and a URL path for each of a device image and a company image.
Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for the identification area
    ''' </summary>
    Public Interface IGUIIdentification

        Property Line1Label() As String
        Property Line1Text() As String
        Property Line2Label() As String
        Property Line2Text() As String
        Property Line3Label() As String
        Property Line3Text() As String
        Property DeviceImagePath() As String
        Property CompanyImagePath() As String
        Property DeviceImageUrlPath() As String
        Property CompanyImageUrlPath() As String

    End Interface

End Namespace
