' Stand-in for ADODB and SQL Server: a Recordset holds the whole result in memory, read from SQLite
' through Connection, so MoveFirst and RecordCount work as with a static client-side cursor.
Public Enum CursorTypeEnum
    adOpenStatic = 3
End Enum

Public Enum LockTypeEnum
    adLockReadOnly = 1
End Enum

Public Class Field
    Friend oRs As Recordset
    Friend lOrdinal As Integer

    Public ReadOnly Property Name() As String
        Get
            Return oRs.strNames(lOrdinal)
        End Get
    End Property

    ''' <summary>The value in the current row; NULL is DBNull.Value.</summary>
    Public ReadOnly Property Value() As Object
        Get
            If oRs.EOF Then Throw New InvalidOperationException("Either BOF or EOF is True.")
            Return oRs.oRows(oRs.lPos)(lOrdinal)
        End Get
    End Property
End Class

Public Class Fields
    Friend oRs As Recordset

    ''' <summary>A field by name, matched case-insensitively, or by ordinal.</summary>
    Default Public ReadOnly Property Item(ByVal index As Object) As Field
        Get
            Dim lIdx As Integer
            If TypeOf index Is String Then
                lIdx = oRs.strNames.FindIndex(Function(s) String.Equals(s, CStr(index), StringComparison.OrdinalIgnoreCase))
                If lIdx < 0 Then Throw New IndexOutOfRangeException("Item cannot be found: " & CStr(index))
            Else
                lIdx = CInt(index)
            End If
            Return New Field With {.oRs = oRs, .lOrdinal = lIdx}
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return oRs.strNames.Count
        End Get
    End Property
End Class

Public Class Recordset
    Friend strNames As New List(Of String)
    Friend oRows As New List(Of Object())
    Friend lPos As Integer

    ''' <summary>Runs strSQL on the open connection and reads every row.</summary>
    Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenStatic, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly, Optional ByVal Options As Integer = -1)
        Dim oRs As Recordset = ActiveConnection.Execute(Source)
        strNames = oRs.strNames
        oRows = oRs.oRows
        lPos = 0
    End Sub

    Public ReadOnly Property Fields() As Fields
        Get
            Return New Fields With {.oRs = Me}
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Object) As Field
        Get
            Return Fields(index)
        End Get
    End Property

    Public ReadOnly Property EOF() As Boolean
        Get
            Return lPos >= oRows.Count
        End Get
    End Property

    Public ReadOnly Property RecordCount() As Integer
        Get
            Return oRows.Count
        End Get
    End Property

    Public Sub MoveNext()
        If lPos < oRows.Count Then lPos += 1
    End Sub

    Public Sub MoveFirst()
        If oRows.Count = 0 Then Throw New InvalidOperationException("Either BOF or EOF is True.")
        lPos = 0
    End Sub
End Class
