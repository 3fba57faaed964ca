Imports Fennoza.AWSysBase

Public Class SysServerTests
    <Fact>
    Public Sub FlowNumbersRisePerTypeAndDifferBetweenTypes()
        ' Each test builds its own fresh database, so flow numbers start from the schema's initial
        ' state and do not carry over between tests.
        Dim objSvc = NewServer()
        Dim strA1 = objSvc.FL_GenerateFlowNo(1302, "")
        Dim strA2 = objSvc.FL_GenerateFlowNo(1302, "")
        Dim strB1 = objSvc.FL_GenerateFlowNo(1303, "")
        ' The comparison is ordinal, so a second number of type 1302 must sort after the first as
        ' text; type 1303 only has to give a different string.
        Assert.True(String.CompareOrdinal(strA2, strA1) > 0)
        Assert.NotEqual(strA1, strB1)
    End Sub

    <Fact>
    Public Sub InsertIdAndFailingStatement()
        Dim objSvc = NewServer()
        Assert.Equal(7, objSvc.DB_GetInsertID("Insert Into SysSystemValue (ParaID, ParaValue) Values (7, 'x')"))
        ' A bad statement returns False rather than throwing, and ErrorMessage then carries the
        ' database's error text, which names the table.
        Assert.False(objSvc.DB_ExecUpdateSQL("Update NoSuchTable Set A=1"))
        Assert.Contains("NoSuchTable", objSvc.ErrorMessage)
        ' The two failed selects differ: DB_ExecSelectSQL still returns an empty recordset (EOF),
        ' while DB_ExecSelectSQLTable returns Nothing.
        Assert.True(objSvc.DB_ExecSelectSQL("Select * From NoSuchTable").EOF)
        Assert.Null(objSvc.DB_ExecSelectSQLTable("Select * From NoSuchTable"))
    End Sub

    <Fact>
    Public Sub LoginAndSystemValuesReadBack()
        Dim objSvc = NewServer()
        Exec(objSvc, "Insert Into SysSystemValue (ParaID, ParaValue) Values (6110, 'note')")
        Assert.Equal("P01", objSvc.LG_GetParaStr(SysConst.ParaDefConstants.PersonNo))
        ' Unset login parameters and missing SysSystemValue ids both read back as empty strings,
        ' not Nothing.
        Assert.Equal("", objSvc.LG_GetParaStr(112))
        Assert.Equal("note", objSvc.DB_GetSystemValue(6110))
        Assert.Equal("", objSvc.DB_GetSystemValue(6120))
    End Sub

    <Fact>
    Public Sub DisplayNameFallsBackToTheNumber()
        Dim objSvc = NewServer()
        Assert.Equal("确认签收", objSvc.CO_ConvertToString(AWSysBase.SysConst.AllConstants.SystemValues, 200))
        ' A value with no display name in the list comes back as its own number in text.
        Assert.Equal("77", objSvc.CO_ConvertToString(AWSysBase.SysConst.AllConstants.SystemValues, 77))
    End Sub
End Class
