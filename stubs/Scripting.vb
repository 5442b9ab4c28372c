' Stand-in for the COM Scripting runtime (no COM here): the program only declares these types.
Namespace Global.Scripting
    Public Class FileSystemObject
    End Class

    Public Class Folder
    End Class

    Public Class File
    End Class
End Namespace
