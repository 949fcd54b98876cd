' Read-only counterpart of IGUIIdentification with the same three text lines and four image paths,
' but without the line labels and without any setters.
Option Strict On
Option Explicit On

Namespace Remoting

    ''' <summary>
    ''' Interface for the data of the identification area
    ''' </summary>
    Public Interface IGUIIdentificationData

        ReadOnly Property Line1Text() As String
        ReadOnly Property Line2Text() As String
        ReadOnly Property Line3Text() As String
        ReadOnly Property DeviceImagePath() As String
        ReadOnly Property CompanyImagePath() As String
        ReadOnly Property DeviceImageUrlPath() As String
        ReadOnly Property CompanyImageUrlPath() As String

    End Interface

End Namespace
