' Replacement for ADODB (ActiveX Data Objects, COM, not on this machine) over SQLite. SKELETON.
Namespace Global.ADODB
    Public Enum DataTypeEnum
        adEmpty = 0
        adSmallInt = 2
        adSingle = 4
        adDouble = 5
        adVarChar = 200
        adVarWChar = 202
    End Enum
    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenDynamic = 2
        adOpenStatic = 3
    End Enum
    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockOptimistic = 3
    End Enum
    Public Enum CommandTypeEnum
        adCmdText = 1
    End Enum
    Public Enum ParameterDirectionEnum
        adParamInput = 1
    End Enum
    Public Enum CursorOptionEnum
        adAddNew = 16778240
    End Enum

    Public Class [Property]
        Public Property Value As Object
    End Class
    Public Class Properties
        Default Public ReadOnly Property Item(Index As Object) As [Property]
            Get
                Return New [Property]
            End Get
        End Property
    End Class
    Public Class Field
        Public Property Value As Object

        ' rs!Name assigned to a String or Short gives the field's value, as ADO's default property does.
        Public Shared Narrowing Operator CType(f As Field) As String
            Return CStr(f.Value)
        End Operator

        Public Shared Narrowing Operator CType(f As Field) As Short
            Return CShort(f.Value)
        End Operator
    End Class
    Public Class Fields
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return New Field
            End Get
        End Property
    End Class
    Public Class Parameter
    End Class
    Public Class Parameters
        Public Sub Append(Obj As Object)
        End Sub
    End Class

    Public Class Connection
        Public Property Provider As String
        Public ReadOnly Property Properties As New Properties
        Public Sub Open()
        End Sub
        Public Sub Close()
        End Sub
        Public Function Execute(CommandText As String, Optional ByRef RecordsAffected As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Return Nothing
        End Function
    End Class

    Public Class Recordset
        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
        End Sub
        Public ReadOnly Property EOF As Boolean
        Public Sub MoveNext()
        End Sub
        Public Sub Close()
        End Sub
        Public ReadOnly Property RecordCount As Integer
        Public Sub AddNew()
        End Sub
        Public Sub Update()
        End Sub
        Public ReadOnly Property Fields As New Fields
        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property
    End Class
    Public Class RecordsetClass
        Inherits Recordset
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String
        Public Property CommandType As CommandTypeEnum
        Public ReadOnly Property Parameters As New Parameters
        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
            Return New Parameter
        End Function
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional Options As Integer = -1) As Recordset
            Return Nothing
        End Function
    End Class
End Namespace
