''' <summary>
''' Settings shared by the whole plug-in.
''' </summary>
Module MainModule

    ''' <summary>
    ''' Format provider for the texts that the plug-in parses itself. Its numbers are English; for
    ''' dates it leaves the current culture's calendar and separators in force, the same ones that
    ''' CUtils builds its date formats from.
    ''' </summary>
    Friend ReadOnly NumberFormat_EN As System.Globalization.NumberFormatInfo = New System.Globalization.CultureInfo("en-US", False).NumberFormat

End Module

''' <summary>
''' Zero levels of the FF date and time types, as years to add to a Date of Nothing (1 Jan of
''' year 1).
''' </summary>
Friend Class CFF
    ''' <summary>Date: the year field counts from 1900, so year 0 is 1 Jan 1900.</summary>
    Friend Const RECEPTION_DATE_ZEROLEVEL As Integer = 1899
    ''' <summary>TimeOfDay: the day field counts from 1 Jan 1984, as in CUtils.GetGUI_TimeOfDay.</summary>
    Friend Const TIME_OF_DAY_ZEROLEVEL As Integer = 1983
End Class

''' <summary>
''' Positions in the argument array of ConvertFFDate, ConvertFFTimeOfDay and
''' ConvertTimeValueToTimeStamp: the same layout as the other conversions (flag, value, error
''' text). A flag other than 0 turns the device value into GUI text, 0 turns GUI text into the
''' device value; both are read from the one value position.
''' </summary>
Friend Class CDateTimeConstants
    Friend Const nClickIndex As Integer = 0
    Friend Const nDimValueIndex As Integer = 1
    Friend Const nGUIValueIndex As Integer = 1
    Friend Const nErrorOccuredTextIndex As Integer = 2
End Class
