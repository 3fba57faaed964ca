''' <summary>
''' The service that every data class holds: the database connection, the login values that the
''' host sets, system values, flow numbers, display names and the small helpers the classes share.
''' </summary>
Public Class SysServer
    Private oConn As ADODB.Connection
    Private strErrorMsg As String = ""
    Private oLoginParas As New Dictionary(Of Integer, String)

    ''' <summary>Opens the database that strConnect names; False with ErrorMessage on failure.</summary>
    Public Function DB_Connect(ByVal strConnect As String) As Boolean
        Try
            oConn = New ADODB.Connection
            oConn.Open(strConnect)
            Return True
        Catch ex As Exception
            oConn = Nothing
            strErrorMsg = ex.Message
            Return False
        End Try
    End Function

    Public Function DB_IsConnect() As Boolean
        Return oConn IsNot Nothing AndAlso oConn.State = 1
    End Function

    ''' <summary>The last database error.</summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return strErrorMsg
        End Get
    End Property

    ''' <summary>Sets a login value (person 101, department 100, local site 112, ...).</summary>
    Public Sub LG_SetParaStr(ByVal lParaID As Integer, ByVal strValue As String)
        oLoginParas(lParaID) = strValue
    End Sub

    Public Function LG_GetParaStr(ByVal lParaID As Integer) As String
        Dim strValue As String = ""
        If oLoginParas.TryGetValue(lParaID, strValue) Then Return strValue
        Return ""
    End Function

    ''' <summary>Runs a query; on an error sets ErrorMessage and returns an empty recordset.</summary>
    Public Function DB_ExecSelectSQL(ByVal strSQL As String, Optional ByVal bFlag As Boolean = True, Optional ByVal oParas() As Object = Nothing) As ADODB.Recordset
        Try
            Return oConn.Execute(strSQL, oParas)
        Catch ex As Exception
            strErrorMsg = ex.Message
            Return New ADODB.Recordset
        End Try
    End Function

    ''' <summary>Runs a query into a table; Nothing on an error.</summary>
    Public Function DB_ExecSelectSQLTable(ByVal strSQL As String, Optional ByVal bFlag As Boolean = True, Optional ByVal oParas() As Object = Nothing) As DataTable
        Try
            Dim rs As ADODB.Recordset = oConn.Execute(strSQL, oParas)
            Dim dt As New DataTable
            For i As Integer = 0 To rs.Fields.Count - 1
                Dim strName As String = rs.Fields(i).Name
                While dt.Columns.Contains(strName)
                    strName = strName & "1"
                End While
                dt.Columns.Add(strName, GetType(Object))
            Next
            While Not rs.EOF
                Dim oRow(rs.Fields.Count - 1) As Object
                For i As Integer = 0 To oRow.Length - 1
                    oRow(i) = rs.Fields(i).Value
                Next
                dt.Rows.Add(oRow)
                rs.MoveNext()
            End While
            Return dt
        Catch ex As Exception
            strErrorMsg = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>Runs INSERT, UPDATE, DELETE or a ";"-separated batch; False on an error.</summary>
    Public Function DB_ExecUpdateSQL(ByVal strSQL As String, Optional ByVal bFlag As Boolean = True, Optional ByVal oParas() As Object = Nothing) As Boolean
        Try
            oConn.Execute(strSQL, oParas)
            Return True
        Catch ex As Exception
            strErrorMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>Runs an INSERT and returns the key the database gave the row; 0 on an error.</summary>
    Public Function DB_GetInsertID(ByVal strSQL As String, Optional ByVal bFlag As Boolean = True, Optional ByVal oParas() As Object = Nothing) As Integer
        Try
            oConn.Execute(strSQL, oParas)
            Return CInt(SB_MyVal(oConn.Execute("Select @@IDENTITY").Fields(0).Value))
        Catch ex As Exception
            strErrorMsg = ex.Message
            Return 0
        End Try
    End Function

    ''' <summary>Fills the caller's recordset with a static, read-only result.</summary>
    Public Function DB_GetRecordSet(ByRef rs As ADODB.Recordset, ByVal strSQL As String, ByVal CursorType As ADODB.CursorTypeEnum, ByVal LockType As ADODB.LockTypeEnum, ByVal lOptions As Integer) As Boolean
        Try
            rs.Open(strSQL, oConn, CursorType, LockType, lOptions)
            Return True
        Catch ex As Exception
            strErrorMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>A row of SysSystemValue; "" when there is none.</summary>
    Public Function DB_GetSystemValue(ByVal lParaID As Integer) As String
        Return SB_MyTrim(FirstValue(DB_ExecSelectSQL("Select ParaValue From SysSystemValue Where ParaID=@p0", False, New Object() {lParaID})))
    End Function

    ''' <summary>The next number of a flow type, from SysFlowNo: unique and rising per type.</summary>
    Public Function FL_GenerateFlowNo(ByVal lFlowType As Integer, ByVal strPara As String) As String
        DB_ExecUpdateSQL("Insert Into SysFlowNo (FlowType, LastNo) Values (@p0, 0) On Conflict(FlowType) Do Nothing; Update SysFlowNo Set LastNo=LastNo+1 Where FlowType=@p0", False, New Object() {lFlowType})
        Dim lNo As Integer = CInt(SB_MyVal(FirstValue(DB_ExecSelectSQL("Select LastNo From SysFlowNo Where FlowType=@p0", False, New Object() {lFlowType}))))
        Return lFlowType & Format(lNo, "000000")
    End Function

    ''' <summary>The display name of a code from SysConstant; the code as text when there is none.</summary>
    Public Function CO_ConvertToString(ByVal lConstType As Integer, ByVal lValue As Integer) As String
        Dim rs As ADODB.Recordset = DB_ExecSelectSQL("Select ConstName From SysConstant Where ConstType=@p0 And ConstValue=@p1", False, New Object() {lConstType, lValue})
        If rs.EOF Then Return CStr(lValue)
        Return SB_MyTrim(rs.Fields(0).Value)
    End Function

    Public Function CO_ConvertToInteger(ByVal v As Object) As Integer
        Return CInt(SB_MyVal(v))
    End Function

    Public Function DB_MyDate(ByVal v As Object) As Date
        If v Is Nothing OrElse IsDBNull(v) OrElse Not IsDate(v) Then Return CDate("1900-01-01")
        Return CDate(v)
    End Function

    ''' <summary>The number in a value, 0 for NULL, Nothing or text that does not start with one.</summary>
    Public Function SB_MyVal(ByVal v As Object) As Double
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        If IsNumeric(v) Then Return CDbl(v)
        Return Val(CStr(v))
    End Function

    Public Function SB_MyTrim(ByVal v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        Return Trim(CStr(v))
    End Function

    ''' <summary>A value made safe for a quoted SQL literal: quotes doubled, nothing trimmed.</summary>
    Public Function SB_FormatSQLString(ByVal v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return ""
        Return CStr(v).Replace("'", "''")
    End Function

    ''' <summary>One more than the largest strField of strTable under strAddWhere; strDefault when none.</summary>
    Public Function SB_GetNextIndex(ByVal strTable As String, ByVal strField As String, ByVal strAddWhere As String, ByVal strDefault As String) As String
        Dim v As Object = FirstValue(DB_ExecSelectSQL("Select Max(" & strField & ") From " & strTable & " Where 1=1 " & strAddWhere, False))
        If v Is Nothing OrElse IsDBNull(v) Then Return strDefault
        Return CStr(SB_MyVal(v) + 1)
    End Function

    ''' <summary>Adds a condition that starts with " And" to a query, with or without a Where.</summary>
    Public Function SB_AddSQLString(ByVal strSQL As String, ByVal strAddWhere As String) As String
        If InStr(1, strSQL, " where ", CompareMethod.Text) > 0 Then Return strSQL & " " & strAddWhere
        Return strSQL & " Where 1=1 " & strAddWhere
    End Function

    Public Function SB_GetTimeNow() As String
        Return Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>How many items a separated list holds; a trailing separator adds none.</summary>
    Public Function SB_SeperateGetCount(ByVal str As String, ByVal strSep As String) As Integer
        If String.IsNullOrEmpty(str) Then Return 0
        If str.EndsWith(strSep) Then str = str.Substring(0, str.Length - strSep.Length)
        Return Split(str, strSep).Length
    End Function

    ''' <summary>The lIndex-th item, counted from 1; "" past the end.</summary>
    Public Function SB_SeperateGetItem(ByVal str As String, ByVal lIndex As Integer, ByVal strSep As String) As String
        Dim strItems() As String = Split(str, strSep)
        If lIndex < 1 Or lIndex > strItems.Length Then Return ""
        Return Trim(strItems(lIndex - 1))
    End Function

    ''' <summary>The first value of a result; Nothing when it has no row.</summary>
    Private Shared Function FirstValue(ByVal rs As ADODB.Recordset) As Object
        If rs.EOF Then Return Nothing
        Return rs.Fields(0).Value
    End Function

    Public Sub Sys_WriteDebug(ByVal strTitle As String, ByVal v As Object)
        Debug.WriteLine(strTitle & ": " & CStr(v))
    End Sub
End Class
