Option Explicit On
Option Strict On

Imports LANTAVIA.Libraries.VirtDatabase

''' <summary>
''' The directory table "_MAINDIRECTORY" of a model database; its rows are the tree's folders.
''' </summary>
Public Class CMainDirectoryTable
    Inherits CTrovisTable

    Public Const MAINDIRECTORY As String = "_MAINDIRECTORY"

    Public Function Open(ByVal aDatabase As CTrovisDatabase) As Boolean
        Return MyBase.TryOpen(aDatabase, MAINDIRECTORY)
    End Function

    Public Function GetID(ByVal anRow As Integer) As String
        Return GetItemString(anRow, "ID")
    End Function

End Class

''' <summary>
''' The parameter table "_MAINPARAMETER" of a model database; its rows are the tree's parameters.
''' </summary>
Public Class CMainParameterTable
    Inherits CTrovisTable

    Public Const MAINPARAMETER As String = "_MAINPARAMETER"

    Public Function Open(ByVal aDatabase As CTrovisDatabase) As Boolean
        Return MyBase.TryOpen(aDatabase, MAINPARAMETER)
    End Function

    Public Function GetID(ByVal anRow As Integer) As String
        Return GetItemString(anRow, "ID")
    End Function

End Class
