' Holds an FF parameter index parsed from text; text that is not a valid Short leaves the index at
' -1, which IsValid reports as invalid, and ToString gives the index back as text.
Option Explicit On
Option Strict On

Namespace Model.CommunicationModel.FF
Public Class CFFAddress : Inherits CCommandAddress

  Private m_nIndex As Short = -1

  Public Sub New(ByVal astrIndex As String)
    Try
      m_nIndex = Short.Parse(astrIndex)
    Catch ex As Exception
    End Try
  End Sub 'New

  Public ReadOnly Property Index() As Short
    Get
      Return m_nIndex
    End Get
  End Property 'Index

  Public Overrides ReadOnly Property IsValid() As Boolean
    Get
      Return m_nIndex >= 0
    End Get
  End Property 'IsValid

  Public Overrides Function ToString() As String
    Return m_nIndex.ToString()
  End Function 'ToString
End Class 'CFFAddress
End Namespace
