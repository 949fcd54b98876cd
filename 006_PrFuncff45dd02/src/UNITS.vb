''' <summary>
''' Members carry fixed numeric unit codes rather than ordinals, so keep their values.
''' </summary>
Module UNITS

    'Used for length
    Friend Enum Length
        mm =         1013
        inch =       1019
    End Enum

    'Used for volume flow
    Friend Enum VolumeFlow
        m3_sec =     1347
        m3_hour =    1349
        liter_sec =  1351
    End Enum


    'Used for Percent
    Friend Const Percent As Integer = 1342
End Module
