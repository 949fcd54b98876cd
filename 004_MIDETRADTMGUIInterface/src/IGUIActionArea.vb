''' <summary>
''' interface for action area control
'''  visualization only i.e. no access to data structures
''' </summary>
Public Interface IGUIActionArea

#Region "Properties"

    ''' <summary>
    ''' list of property ( paths ) and their values
    ''' </summary>
    Property PropertyEntries() As Hashtable

#End Region
End Interface
