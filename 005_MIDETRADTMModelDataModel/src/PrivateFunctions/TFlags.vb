Option Explicit On
Option Strict On

Namespace Global.MIDETRA.DTM.PrivateFunctions

    ''' <summary>
    ''' Where an argument's value comes from. TSeparatorFlags is in part 008 beside
    ''' CArgProperties, which carries it.
    ''' </summary>
    Public Enum TDataSource
        ds_None = 0
    End Enum

    <Flags()> _
    Public Enum TDirectoryFlags
        df_None = 0
    End Enum

    <Flags()> _
    Public Enum TParameterFlags
        pf_None = 0
    End Enum

    ''' <summary>
    ''' State of an item in the tree that a private function may change.
    ''' </summary>
    <Flags()> _
    Public Enum TTreeItemFlags
        tif_ReadOnly = 1
        tif_Disabled = 2
    End Enum

End Namespace
