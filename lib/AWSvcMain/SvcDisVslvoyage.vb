''' <summary>The vessel and voyage part of an order: a row of SvcDisVslvoyage.</summary>
Public Class SvcDisVslvoyage
    Inherits AWSysBase.SysBaseCargo

    Private lOrderDisVslvoyageID As Integer

    Public Sub New()
        ClearData()
    End Sub

    Public ReadOnly Property OrderDisVslvoyageID() As Integer
        Get
            Return lOrderDisVslvoyageID
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        If lKey < 0 Then lKey = lOrderDisVslvoyageID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcDisVslvoyage", "OrderDisVslvoyageID", lKey)
        If rsTmp Is Nothing Then ClearData() : Return False
        lOrderDisVslvoyageID = lKey
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' The row holds only its key: a new one is inserted with a NULL key, which the database assigns.
        Return DB_SaveRow("SvcDisVslvoyage", "OrderDisVslvoyageID", lOrderDisVslvoyageID,
            New String() {"OrderDisVslvoyageID"}, New Object() {If(lOrderDisVslvoyageID < 0, Nothing,
            CObj(lOrderDisVslvoyageID))})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderDisVslvoyageID = -1
    End Sub
End Class
