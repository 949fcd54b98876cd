Option Explicit On
Option Strict On

Namespace DeviceDTM.Presentation

    ''' <summary>Base of a DTM's GUI control, the user control that the frame application shows in its window.</summary>
    Public Class CDtmActiveXInterface
        Inherits UserControl

    End Class

End Namespace
