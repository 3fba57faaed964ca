''' <summary>An account of a fee: a row of SvcAccount.</summary>
Public Class SvcAccount
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' The row key is -1 after ClearData and is set by LoadFromDB or by SaveToDB through
    ''' DB_SaveRow. FinFee.SaveToDBNew copies it into the fee row right after saving, so it must
    ''' hold the new key by then.
    ''' </summary>
    Private lAccountID As Integer
    ''' <summary>
    ''' This field is reset to -1 by ClearData, not 0, so an account not tied to an order is stored
    ''' with -1 unless the caller sets it.
    ''' </summary>
    Private lOrderBillID As Integer
    Private lInnerType As Integer
    ''' <summary>
    ''' ClearData resets the string fields to "", so a new or cleared object holds empty strings and
    ''' not Nothing.
    ''' </summary>
    Private strSectionNo As String
    Private strFeeObjectNo As String
    Private strFeeTypeNo As String
    Private cUnitPrice As Decimal
    Private cUnit As Decimal
    Private lUnitType As Integer
    ''' <summary>
    ''' The total is stored as given. Nothing in this class derives it from UnitPrice and Unit.
    ''' </summary>
    Private cTotalFeeAmount As Decimal
    Private lTaxRateType As Integer
    Private cTotalTaxAmount As Decimal
    Private cTaxAmount As Decimal
    Private lCurrencyType As Integer
    ''' <summary>
    ''' ClearData sets this to 0, while FinFee.GetExchRate returns 1 for a currency without rates,
    ''' so a caller has to set the rate explicitly.
    ''' </summary>
    Private cExchangeRate As Decimal
    Private lAccountType As Integer
    Private strAccountNote As String
    Private lCreditDebitType As Integer
    Private strCostcenter As String
    Private lExternalAuthority As Integer
    ''' <summary>
    ''' FinFee.ChangeConfirmFlag loads the account, sets this flag and saves it.
    ''' </summary>
    Private lConfirmFlag As Integer
    ''' <summary>
    ''' After ClearData, the date fields hold 1900-01-01 to mean "no date". FunMakeFee likewise
    ''' treats a year of 1900 as an unset date.
    ''' </summary>
    Private dtConfirmDate As Date
    Private strConfirmPersonNo As String
    Private dtLatestDate As Date
    Private strLatestPersonNo As String
    Private dtMakingDate As Date
    Private strMakingPersonNo As String
    Private strDepartmentNo As String

    ''' <summary>
    ''' Calling ClearData here makes a fresh object NEW, with key -1 and empty strings.
    ''' </summary>
    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>
    ''' The key is read-only, so only LoadFromDB, ClearData and SaveToDB change it. Callers cannot
    ''' point the object at another row by hand.
    ''' </summary>
    Public ReadOnly Property AccountID() As Integer
        Get
            Return lAccountID
        End Get
    End Property

    Public Property OrderBillID() As Integer
        Get
            Return lOrderBillID
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value exits here without calling ChangeObjStatus, so ObjStatus
            ' is untouched and a loaded CLEAN object stays CLEAN. Every setter below follows this
            ' pattern.
            If lOrderBillID = value Then Exit Property
            lOrderBillID = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property InnerType() As Integer
        Get
            Return lInnerType
        End Get
        Set(ByVal value As Integer)
            If lInnerType = value Then Exit Property
            lInnerType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property SectionNo() As String
        Get
            Return strSectionNo
        End Get
        Set(ByVal value As String)
            ' VB's string = treats Nothing and "" as equal, so setting Nothing over "" counts as
            ' no change and the field keeps "".
            If strSectionNo = value Then Exit Property
            strSectionNo = value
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
            ' Decimal equality ignores scale: 2.0 and 2.00 compare equal, so setting one over the
            ' other is no change.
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

    Public Property UnitType() As Integer
        Get
            Return lUnitType
        End Get
        Set(ByVal value As Integer)
            If lUnitType = value Then Exit Property
            lUnitType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TotalFeeAmount() As Decimal
        Get
            Return cTotalFeeAmount
        End Get
        Set(ByVal value As Decimal)
            ' Changing the total does not touch UnitPrice or Unit, nor the reverse. Keeping them
            ' consistent is left to the caller.
            If cTotalFeeAmount = value Then Exit Property
            cTotalFeeAmount = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TaxRateType() As Integer
        Get
            Return lTaxRateType
        End Get
        Set(ByVal value As Integer)
            If lTaxRateType = value Then Exit Property
            lTaxRateType = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TotalTaxAmount() As Decimal
        Get
            Return cTotalTaxAmount
        End Get
        Set(ByVal value As Decimal)
            If cTotalTaxAmount = value Then Exit Property
            cTotalTaxAmount = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property TaxAmount() As Decimal
        Get
            Return cTaxAmount
        End Get
        Set(ByVal value As Decimal)
            If cTaxAmount = value Then Exit Property
            cTaxAmount = value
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

    Public Property ExchangeRate() As Decimal
        Get
            Return cExchangeRate
        End Get
        Set(ByVal value As Decimal)
            If cExchangeRate = value Then Exit Property
            cExchangeRate = value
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

    Public Property AccountNote() As String
        Get
            Return strAccountNote
        End Get
        Set(ByVal value As String)
            If strAccountNote = value Then Exit Property
            strAccountNote = value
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

    Public Property Costcenter() As String
        Get
            Return strCostcenter
        End Get
        Set(ByVal value As String)
            If strCostcenter = value Then Exit Property
            strCostcenter = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ExternalAuthority() As Integer
        Get
            Return lExternalAuthority
        End Get
        Set(ByVal value As Integer)
            If lExternalAuthority = value Then Exit Property
            lExternalAuthority = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ConfirmFlag() As Integer
        Get
            Return lConfirmFlag
        End Get
        Set(ByVal value As Integer)
            ' If ChangeConfirmFlag sets the flag the account already has, the setter exits here,
            ' the object stays CLEAN and SaveToDB writes nothing.
            If lConfirmFlag = value Then Exit Property
            lConfirmFlag = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ConfirmDate() As Date
        Get
            Return dtConfirmDate
        End Get
        Set(ByVal value As Date)
            ' Date equality compares the full value, time included, so a date that differs only in
            ' its time of day still counts as a change.
            If dtConfirmDate = value Then Exit Property
            dtConfirmDate = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property ConfirmPersonNo() As String
        Get
            Return strConfirmPersonNo
        End Get
        Set(ByVal value As String)
            If strConfirmPersonNo = value Then Exit Property
            strConfirmPersonNo = value
            ChangeObjStatus()
        End Set
    End Property

    Public Property LatestDate() As Date
        Get
            Return dtLatestDate
        End Get
        Set(ByVal value As Date)
            ' LatestDate and LatestPersonNo are plain fields. Nothing in this class stamps them on
            ' save.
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
        ' Any negative key, not only the default -1, means reload the key held. On a NEW object
        ' that key is -1 itself.
        If lKey < 0 Then lKey = lAccountID
        ' DB_LoadRow gives Nothing when no row has the key, which the next line tests.
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("SvcAccount", "AccountID", lKey)
        ' A failed load clears the object, so unsaved edits are lost even when only a reload was
        ' asked for.
        If rsTmp Is Nothing Then ClearData() : Return False
        ' The key is taken only after a row is found, so a failed load never leaves a key pointing
        ' at a missing row.
        lAccountID = lKey
        ' Values go into the backing fields, not through the setters, so loading does not call
        ' ChangeObjStatus. The status is set once, at the end.
        lOrderBillID = G_objService.SB_MyVal(rsTmp.Fields("OrderBillID").Value)
        lInnerType = G_objService.SB_MyVal(rsTmp.Fields("InnerType").Value)
        strSectionNo = G_objService.SB_MyTrim(rsTmp.Fields("SectionNo").Value)
        strFeeObjectNo = G_objService.SB_MyTrim(rsTmp.Fields("FeeObjectNo").Value)
        strFeeTypeNo = G_objService.SB_MyTrim(rsTmp.Fields("FeeTypeNo").Value)
        cUnitPrice = G_objService.SB_MyVal(rsTmp.Fields("UnitPrice").Value)
        cUnit = G_objService.SB_MyVal(rsTmp.Fields("Unit").Value)
        lUnitType = G_objService.SB_MyVal(rsTmp.Fields("UnitType").Value)
        cTotalFeeAmount = G_objService.SB_MyVal(rsTmp.Fields("TotalFeeAmount").Value)
        lTaxRateType = G_objService.SB_MyVal(rsTmp.Fields("TaxRateType").Value)
        cTotalTaxAmount = G_objService.SB_MyVal(rsTmp.Fields("TotalTaxAmount").Value)
        cTaxAmount = G_objService.SB_MyVal(rsTmp.Fields("TaxAmount").Value)
        lCurrencyType = G_objService.SB_MyVal(rsTmp.Fields("CurrencyType").Value)
        cExchangeRate = G_objService.SB_MyVal(rsTmp.Fields("ExchangeRate").Value)
        lAccountType = G_objService.SB_MyVal(rsTmp.Fields("AccountType").Value)
        strAccountNote = G_objService.SB_MyTrim(rsTmp.Fields("AccountNote").Value)
        lCreditDebitType = G_objService.SB_MyVal(rsTmp.Fields("CreditDebitType").Value)
        strCostcenter = G_objService.SB_MyTrim(rsTmp.Fields("Costcenter").Value)
        lExternalAuthority = G_objService.SB_MyVal(rsTmp.Fields("ExternalAuthority").Value)
        lConfirmFlag = G_objService.SB_MyVal(rsTmp.Fields("ConfirmFlag").Value)
        ' DB_MyDate converts these date columns the same way FunMakeFee reads its stock dates.
        dtConfirmDate = G_objService.DB_MyDate(rsTmp.Fields("ConfirmDate").Value)
        strConfirmPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("ConfirmPersonNo").Value)
        dtLatestDate = G_objService.DB_MyDate(rsTmp.Fields("LatestDate").Value)
        strLatestPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("LatestPersonNo").Value)
        dtMakingDate = G_objService.DB_MyDate(rsTmp.Fields("MakingDate").Value)
        strMakingPersonNo = G_objService.SB_MyTrim(rsTmp.Fields("MakingPersonNo").Value)
        strDepartmentNo = G_objService.SB_MyTrim(rsTmp.Fields("DepartmentNo").Value)
        ' CLEAN is set only after every field is filled, so a SaveToDB straight after a load
        ' writes nothing.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>Inserts a NEW row (the key is set), updates a DIRTY one, writes nothing for a CLEAN one.</summary>
    Public Function SaveToDB() As Boolean
        ' Column names and values are paired by position, so the two arrays must keep the same
        ' length and order. AccountID is passed separately as the key and must not appear in them.
        ' A new column needs a field, a property, a load line, a clear line and an entry at the
        ' same index in both arrays.
        Return DB_SaveRow("SvcAccount", "AccountID", lAccountID, New String() {"OrderBillID", "InnerType",
            "SectionNo", "FeeObjectNo", "FeeTypeNo", "UnitPrice", "Unit", "UnitType", "TotalFeeAmount",
            "TaxRateType", "TotalTaxAmount", "TaxAmount", "CurrencyType", "ExchangeRate", "AccountType",
            "AccountNote", "CreditDebitType", "Costcenter", "ExternalAuthority", "ConfirmFlag", "ConfirmDate",
            "ConfirmPersonNo", "LatestDate", "LatestPersonNo", "MakingDate", "MakingPersonNo", "DepartmentNo"},
            New Object() {lOrderBillID, lInnerType, strSectionNo, strFeeObjectNo, strFeeTypeNo, cUnitPrice,
            cUnit, lUnitType, cTotalFeeAmount, lTaxRateType, cTotalTaxAmount, cTaxAmount, lCurrencyType,
            cExchangeRate, lAccountType, strAccountNote, lCreditDebitType, strCostcenter, lExternalAuthority,
            lConfirmFlag, dtConfirmDate, strConfirmPersonNo, dtLatestDate, strLatestPersonNo, dtMakingDate,
            strMakingPersonNo, strDepartmentNo})
    End Function

    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ' With status NEW and key -1 after this, the next SaveToDB inserts a new row instead of
        ' updating the old one.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lAccountID = -1
        ' OrderBillID is reset to -1, while the other integer fields go to 0.
        lOrderBillID = -1
        lInnerType = 0
        strSectionNo = ""
        strFeeObjectNo = ""
        strFeeTypeNo = ""
        cUnitPrice = 0
        cUnit = 0
        lUnitType = 0
        cTotalFeeAmount = 0
        lTaxRateType = 0
        cTotalTaxAmount = 0
        cTaxAmount = 0
        lCurrencyType = 0
        ' ExchangeRate is cleared to 0, not to the 1 that FinFee.GetExchRate falls back to.
        cExchangeRate = 0
        lAccountType = 0
        strAccountNote = ""
        lCreditDebitType = 0
        strCostcenter = ""
        lExternalAuthority = 0
        lConfirmFlag = 0
        ' All three date fields use the same 1900-01-01 sentinel.
        dtConfirmDate = CDate("1900-01-01")
        strConfirmPersonNo = ""
        dtLatestDate = CDate("1900-01-01")
        strLatestPersonNo = ""
        dtMakingDate = CDate("1900-01-01")
        strMakingPersonNo = ""
        strDepartmentNo = ""
    End Sub
End Class
