''' <summary>A stored address: a row of TsObjAddress, read only.</summary>
Public Class TsObjAddress
    Inherits AWSysBase.SysBaseCargo

    ''' <summary>
    ''' -1 until LoadFromDB finds a row, and reset to -1 by ClearData.
    ''' </summary>
    Private lTsObjAddressID As Integer
    Private strAddressContact As String
    Private strAddressTel As String
    Private strAddressMobile As String
    Private strProvinceNo As String
    Private strCityNo As String
    Private strAreaNo As String
    Private strDeliverAddress As String

    Public Sub New()
        ClearData()
    End Sub

    ''' <summary>
    ''' The class has no setters and no save, so its values change only through LoadFromDB or
    ''' ClearData. ChangeObjStatus is never called, so the status is only NEW or CLEAN.
    ''' </summary>
    Public ReadOnly Property TsObjAddressID() As Integer
        Get
            Return lTsObjAddressID
        End Get
    End Property

    ''' <summary>
    ''' Contact text, trimmed on load, or "" when the column is NULL.
    ''' </summary>
    Public ReadOnly Property AddressContact() As String
        Get
            Return strAddressContact
        End Get
    End Property

    Public ReadOnly Property AddressTel() As String
        Get
            Return strAddressTel
        End Get
    End Property

    Public ReadOnly Property AddressMobile() As String
        Get
            Return strAddressMobile
        End Get
    End Property

    Public ReadOnly Property ProvinceNo() As String
        Get
            Return strProvinceNo
        End Get
    End Property

    Public ReadOnly Property CityNo() As String
        Get
            Return strCityNo
        End Get
    End Property

    Public ReadOnly Property AreaNo() As String
        Get
            Return strAreaNo
        End Get
    End Property

    Public ReadOnly Property DeliverAddress() As String
        Get
            Return strDeliverAddress
        End Get
    End Property

    ''' <summary>-1 reloads the key held; when no row loads, the object is cleared and False returned.</summary>
    Public Function LoadFromDB(Optional ByVal lKey As Integer = -1) As Boolean
        ' A negative argument reuses the held key. On a cleared object that is -1, which
        ' DB_LoadRow rejects, so the call returns False.
        If lKey < 0 Then lKey = lTsObjAddressID
        Dim rsTmp As ADODB.Recordset = DB_LoadRow("TsObjAddress", "TsObjAddressID", lKey)
        ' A failed load clears the previous address as well, so readers see "" rather than stale
        ' values.
        If rsTmp Is Nothing Then ClearData() : Return False
        lTsObjAddressID = lKey
        ' SB_MyTrim maps NULL to "" and trims, for example " 021 " becomes "021".
        strAddressContact = G_objService.SB_MyTrim(rsTmp.Fields("AddressContact").Value)
        strAddressTel = G_objService.SB_MyTrim(rsTmp.Fields("AddressTel").Value)
        strAddressMobile = G_objService.SB_MyTrim(rsTmp.Fields("AddressMobile").Value)
        strProvinceNo = G_objService.SB_MyTrim(rsTmp.Fields("ProvinceNo").Value)
        strCityNo = G_objService.SB_MyTrim(rsTmp.Fields("CityNo").Value)
        strAreaNo = G_objService.SB_MyTrim(rsTmp.Fields("AreaNo").Value)
        strDeliverAddress = G_objService.SB_MyTrim(rsTmp.Fields("DeliverAddress").Value)
        ' CLEAN marks the fields as matching the stored row.
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_CLEAN
        Return True
    End Function

    ''' <summary>
    ''' bCopy is not used. This resets the object to NEW with key -1 and all seven texts set to "".
    ''' </summary>
    Public Sub ClearData(Optional ByVal bCopy As Boolean = False)
        ObjStatus = AWSysBase.SysConst.SysObjStatusConstants.SYS_OBJ_STATUS_NEW
        lTsObjAddressID = -1
        strAddressContact = ""
        strAddressTel = ""
        strAddressMobile = ""
        strProvinceNo = ""
        strCityNo = ""
        strAreaNo = ""
        strDeliverAddress = ""
    End Sub
End Class
