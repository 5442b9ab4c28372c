''' <summary>
''' Keeps one shared ADO connection, cn, to the Jet database file named by vDBpath; OpenCon creates
''' and opens a new connection on each call, CloseCon closes and releases it, and both discard any
''' error.
''' </summary>
Module ModDatabaseConnection
    'Code to open a connection with the database
    Public cn As ADODB.Connection
    Public vDBpath As String
    Public Sub OpenCon()
        Try
            cn = New ADODB.Connection
            cn.Provider = "Microsoft.jet.oledb.4.0"
            cn.Properties("Data Source").Value = vDBpath
            cn.Properties("Jet OLEDB:Database Password").Value = "<DB_PASSWORD>"
            cn.Open()

        Catch ex As Exception

        End Try
    End Sub

    Public Sub CloseCon()
        On Error GoTo ErrorRout
        cn.Close()
        cn = Nothing
        Exit Sub
ErrorRout:
    End Sub

End Module
