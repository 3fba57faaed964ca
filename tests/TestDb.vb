Imports Fennoza.AWSysBase

''' <summary>A fresh database from db/schema.sql in a temp folder, with a connected SysServer.</summary>
Public Module TestDb
    Public Function NewServer() As SysServer
        Dim strFile As String = IO.Path.Combine(IO.Path.GetTempPath(), "awtruck-" & Guid.NewGuid().ToString("N") & ".db")
        Dim objSvc As New SysServer
        Assert.True(objSvc.DB_Connect("Data Source=" & strFile & ";Pooling=False"))
        Assert.True(objSvc.DB_ExecUpdateSQL(IO.File.ReadAllText(IO.Path.Combine(AppContext.BaseDirectory, "schema.sql"))), objSvc.ErrorMessage)
        objSvc.LG_SetParaStr(SysConst.LGParaType.PerNo, "P01")
        Return objSvc
    End Function

    ''' <summary>Runs plain SQL that sets up a case.</summary>
    Public Sub Exec(ByVal objSvc As SysServer, ByVal strSQL As String)
        Assert.True(objSvc.DB_ExecUpdateSQL(strSQL), objSvc.ErrorMessage)
    End Sub

    ''' <summary>The first value of a query.</summary>
    Public Function Scalar(ByVal objSvc As SysServer, ByVal strSQL As String) As Object
        Dim rs As ADODB.Recordset = objSvc.DB_ExecSelectSQL(strSQL)
        If rs.EOF Then Return Nothing
        Return rs.Fields(0).Value
    End Function

    ''' <summary>The first value of a query as a number.</summary>
    Public Function Num(ByVal objSvc As SysServer, ByVal strSQL As String) As Double
        Return objSvc.SB_MyVal(Scalar(objSvc, strSQL))
    End Function

    ''' <summary>The first value of a query as trimmed text.</summary>
    Public Function Str(ByVal objSvc As SysServer, ByVal strSQL As String) As String
        Return objSvc.SB_MyTrim(Scalar(objSvc, strSQL))
    End Function
End Module
