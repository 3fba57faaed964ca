''' <summary>A fee of an order or car bill: a row of SvcOrderFee; AccountID links it to its SvcAccount.</summary>
Public Class SvcOrderFee
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' The row key is -1 after ClearData and is set by LoadFromDB or by SaveToDB through
    ''' DB_SaveRow. FinFee.Delete passes it as the row to remove.
    ''' </summary>
    Private lOrderFeeID As Integer
    ''' <summary>
    ''' This links the fee to its SvcAccount row. FinFee.SaveToDBNew fills it from the saved
    ''' account's AccountID before saving this row. FinFee.Delete and ChangeConfirmFlag read it
    ''' after loading to reach the account, and -1 means no account.
    ''' </summary>
    Private lAccountID As Integer
    ''' <summary>
    ''' OrderBillID and TrkCarBillID both start at -1. A fee may carry either link, and nothing here
    ''' requires one.
    ''' </summary>
    Private lOrderBillID As Integer
    Private lTrkCarBillID As Integer
    Private strFeeObjectNo As String
    Private strFeeTypeNo As String
    Private cUnitPrice As Decimal
    Private cUnit As Decimal
    ''' <summary>
    ''' FeeAmount is stored as given. FunMakeFee, by contrast, prices a PriceFeeItem as Max(Unit ×
    ''' UnitPrice, MinFee): 10 pieces at 5 give 50, and with a MinFee of 80 the amount is 80.
    ''' </summary>
    Private cFeeAmount As Decimal
    ''' <summary>
    ''' InitAmount is stored separately, and no code here keeps it in step with FeeAmount.
    ''' </summary>
    Private cInitAmount As Decimal
    Private lCurrencyType As Integer
    Private lAccountType As Integer
    Private strFeeNote As String
    Private lFeePayType As Integer
    Private strClassNo As String
    Private lCreditDebitType As Integer
    Private dtLatestDate As Date
    Private strLatestPersonNo As String
    Private dtMakingDate As Date
    Private strMakingPersonNo As String
    Private strDepartmentNo As String

    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>
    ''' The key is read-only, so it changes only through LoadFromDB, ClearData and SaveToDB.
    ''' </summary>
    Public ReadOnly Property OrderFeeID() As Integer
        Get
            Return lOrderFeeID
        End Get
    End Property

    Public Property AccountID() As Integer
        Get
            Return lAccountID
        End Get
        Set(ByVal value As Integer)
            ' Reassigning the linked account's current ID leaves ObjStatus alone, so re-linking a
            ' loaded fee to the same account writes nothing.
            If lAccountID = value Then Exit Property
            lAccountID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TrkCarBillID() As Integer
        Get
            Return lTrkCarBillID
        End Get
        Set(ByVal value As Integer)
            ' Setting TrkCarBillID does not clear OrderBillID, and both links are saved as they
            ' stand.
            If lTrkCarBillID = value Then Exit Property
            lTrkCarBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property FeeObjectNo() As String
        Get
            Return strFeeObjectNo
        End Get
        Set(ByVal value As String)
            If strFeeObjectNo = value Then Exit Property
            strFeeObjectNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property FeeTypeNo() As String
        Get
            Return strFeeTypeNo
        End Get
        Set(ByVal value As String)
            If strFeeTypeNo = value Then Exit Property
            strFeeTypeNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property UnitPrice() As Decimal
        Get
            Return cUnitPrice
        End Get
        Set(ByVal value As Decimal)
            If cUnitPrice = value Then Exit Property
            cUnitPrice = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property Unit() As Decimal
        Get
            Return cUnit
        End Get
        Set(ByVal value As Decimal)
            If cUnit = value Then Exit Property
            cUnit = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property FeeAmount() As Decimal
        Get
            Return cFeeAmount
        End Get
        Set(ByVal value As Decimal)
            If cFeeAmount = value Then Exit Property
            cFeeAmount = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property InitAmount() As Decimal
        Get
            Return cInitAmount
        End Get
        Set(ByVal value As Decimal)
            If cInitAmount = value Then Exit Property
            cInitAmount = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CurrencyType() As Integer
        Get
            Return lCurrencyType
        End Get
        Set(ByVal value As Integer)
            If lCurrencyType = value Then Exit Property
            lCurrencyType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property AccountType() As Integer
        Get
            Return lAccountType
        End Get
        Set(ByVal value As Integer)
            If lAccountType = value Then Exit Property
            lAccountType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property FeeNote() As String
        Get
            Return strFeeNote
        End Get
        Set(ByVal value As String)
            ' Because strings compare with VB's =, assigning Nothing where the field holds ""
            ' counts as no change.
            If strFeeNote = value Then Exit Property
            strFeeNote = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property FeePayType() As Integer
        Get
            Return lFeePayType
        End Get
        Set(ByVal value As Integer)
            If lFeePayType = value Then Exit Property
            lFeePayType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ClassNo() As String
        Get
            Return strClassNo
        End Get
        Set(ByVal value As String)
            If strClassNo = value Then Exit Property
            strClassNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property CreditDebitType() As Integer
        Get
            Return lCreditDebitType
        End Get
        Set(ByVal value As Integer)
            If lCreditDebitType = value Then Exit Property
            lCreditDebitType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LatestDate() As Date
        Get
            Return dtLatestDate
        End Get
        Set(ByVal value As Date)
            ' A date that differs only in its time part still counts as a change.
            If dtLatestDate = value Then Exit Property
            dtLatestDate = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LatestPersonNo() As String
        Get
            Return strLatestPersonNo
        End Get
        Set(ByVal value As String)
            If strLatestPersonNo = value Then Exit Property
            strLatestPersonNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingDate() As Date
        Get
            Return dtMakingDate
        End Get
        Set(ByVal value As Date)
            If dtMakingDate = value Then Exit Property
            dtMakingDate = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property MakingPersonNo() As String
        Get
            Return strMakingPersonNo
        End Get
        Set(ByVal value As String)
            If strMakingPersonNo = value Then Exit Property
            strMakingPersonNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property DepartmentNo() As String
        Get
            Return strDepartmentNo
        End Get
        Set(ByVal value As String)
            If strDepartmentNo = value Then Exit Property
            strDepartmentNo = value
            ChangeObjStatus()
        End Set
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' Any negative key reloads the key held. On a NEW object that key is -1, which finds no
        ' row.
        If lKey < 0 Then lKey = lOrderFeeID
        ' DB_LoadRow gives Nothing when no row has this key.
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcOrderFee", "OrderFeeID", lKey)
        ' A failed load clears every field, unsaved edits included, and FinFee.LoadFee then
        ' reports the missing fee.
        If rsTmp Is Nothing Then ClearData() : Return False
        ' The key is taken only once the row is known to exist.
        lOrderFeeID = lKey
        ' FinFee.Delete uses this value right after loading to delete the account row first, then
        ' this row.
        lAccountID = G_objService.SB_MyVal(rsTmp.Fields("AccountID").Value)
        lOrderBillID = G_objService.SB_MyVal(rsTmp.Fields("OrderBillID").Value)
        ' Loading writes the backing fields, not the setters, so ChangeObjStatus is not called
        ' while loading.
        lTrkCarBillID = G_objService.SB_MyVal(rsTmp.Fields("TrkCarBillID").Value)
        strFeeObjectNo = G_objService.SB_MyTrim(rsTmp.Fields("FeeObjectNo").Value)
        strFeeTypeNo = G_objService.SB_MyTrim(rsTmp.Fields("FeeTypeNo").Value)
        cUnitPrice = G_objService.SB_MyVal(rsTmp.Fields("UnitPrice").Value)
        cUnit = G_objService.SB_MyVal(rsTmp.Fields("Unit").Value)
        cFeeAmount = G_objService.SB_MyVal(rsTmp.Fields("FeeAmount").Value)
        cInitAmount = G_objService.SB_MyVal(rsTmp.Fields("InitAmount").Value)
        lCurrencyType = G_objService.SB_MyVal(rsTmp.Fields("CurrencyType").Value)
        lAccountType = G_objService.SB_MyVal(rsTmp.Fields("AccountType").Value)
        strFeeNote = G_objService.SB_MyTrim(rsTmp.Fields("FeeNote").Value)
        lFeePayType = G_objService.SB_MyVal(rsTmp.Fields("FeePayType").Value)
        strClassNo = G_objService.SB_MyTrim(rsTmp.Fields("ClassNo").Value)
        lCreditDebitType = G_objService.SB_MyVal(rsTmp.Fields("CreditDebitType").Value)
        dtLatestDate = G_objService.DB_MyDate(rsTmp.Fields("LatestDate").Value)
        strLatestPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("LatestPersonNo").Value)
        dtMakingDate = G_objService.DB_MyDate(rsTmp.Fields("MakingDate").Value)
        strMakingPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("MakingPersonNo").Value)
        strDepartmentNo = G_objService.SB_MyTrim(rsTmp.Fields("DepartmentNo").Value)
        ' The object is marked CLEAN only after every field is read.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' Names and values pair by position, so both arrays must stay the same length and order.
        ' OrderFeeID is passed separately as the key and stays out of them. Adding a column means
        ' a field, a property, a load line, a clear line and one entry at the same index in each
        ' array.
        Return DB_SaveRow("SvcOrderFee", "OrderFeeID", lOrderFeeID, New String() {"AccountID", "OrderBillID",
            "TrkCarBillID", "FeeObjectNo", "FeeTypeNo", "UnitPrice", "Unit", "FeeAmount", "InitAmount",
            "CurrencyType", "AccountType", "FeeNote", "FeePayType", "ClassNo", "CreditDebitType", "LatestDate",
            "LatestPersonNo", "MakingDate", "MakingPersonNo", "DepartmentNo"}, New Object() {lAccountID,
            lOrderBillID, lTrkCarBillID, strFeeObjectNo, strFeeTypeNo, cUnitPrice, cUnit, cFeeAmount,
            cInitAmount, lCurrencyType, lAccountType, strFeeNote, lFeePayType, strClassNo, lCreditDebitType,
            dtLatestDate, strLatestPersonNo, dtMakingDate, strMakingPersonNo, strDepartmentNo})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ' With status NEW and key -1, the next SaveToDB inserts rather than updates.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lOrderFeeID = -1
        ' AccountID goes to -1 too, so a cleared fee holds no link until FinFee.SaveToDBNew sets
        ' it.
        lAccountID = -1
        ' OrderBillID and TrkCarBillID reset to -1 rather than 0, unlike the other integer fields.
        lOrderBillID = -1
        lTrkCarBillID = -1
        strFeeObjectNo = ""
        strFeeTypeNo = ""
        cUnitPrice = 0
        cUnit = 0
        cFeeAmount = 0
        cInitAmount = 0
        lCurrencyType = 0
        lAccountType = 0
        strFeeNote = ""
        lFeePayType = 0
        strClassNo = ""
        lCreditDebitType = 0
        ' 1900-01-01 stands for "no date" in both date fields.
        dtLatestDate = CDate("1900-01-01")
        strLatestPersonNo = ""
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
        strDepartmentNo = ""
    End Sub
End Class
