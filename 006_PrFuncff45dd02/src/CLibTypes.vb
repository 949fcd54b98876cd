' Holds the base names of the data model dictionary file and the private dictionary file.
Imports MIDETRA.DTM.PrivateFunctions

Friend Class CLibTypes

    Friend Const DATA_MODEL_DICTIONARY_FILE_NAME As String = "DTMDataModel"
    Friend Const PRIVATE_DICTIONARY_FILE_NAME As String = "PrFunc_ff45dd02"


End Class
