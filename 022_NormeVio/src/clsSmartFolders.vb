' Defines a class with no fields and only an empty constructor.
Imports System.Windows
Imports CYRINO.ProductSelection

Public Class clsSmartFolders


    Public Sub New()

    End Sub


End Class
