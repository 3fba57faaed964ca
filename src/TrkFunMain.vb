''' <summary>
''' Copies a stored address into either the shipper side or the consignee side of a whole bill.
''' SetService must succeed first so that G_objService is set, because both Make methods use it to
''' load the address. MakeAddrShipper fills the load-location fields, and MakeAddrConsignee fills
''' the matching destination fields.
''' </summary>
Public Class TrkFunMain
    Inherits AWSysBase.SysBaseCargo
    Dim strErrorMsg As String = ""
    ''' <summary>
    ''' The server is stored only when DB_IsConnect is true; otherwise G_objService keeps its
    ''' earlier value and False is returned.
    ''' </summary>
    Public Function SetService(objSvc As AWSysBase.SysServer) As Boolean

        If objSvc.DB_IsConnect Then
            Me.G_objService = objSvc
            Return True
        Else
            Return False
        End If
    End Function
    Public ReadOnly Property ErrorMessage As String
        Get
            Return strErrorMsg
        End Get
    End Property

    ''' <summary>
    ''' Scans the first lCount entries in order and returns the index of the first exact match, or
    ''' -1 if none matches. For example, "B" in {"A","B","B"} with lCount 3 gives 1. An lCount
    ''' larger than the array length throws.
    ''' </summary>
    Private Function SubInAddrList(ByVal strAddr As String, ByVal ArrAddr As String(), ByVal lCount As Integer) As Integer
        Dim I As Integer
        For I = 0 To lCount - 1
            If ArrAddr(I) = strAddr Then
                Return I
            End If
        Next
        Return -1
    End Function
    Public Function MakeAddrShipper(oOrderBill As Object, strAddressID As String) As Boolean

        Dim objAddress As New AWSvcMain.TsObjAddress
        objAddress.SetService(G_objService)
        Dim objBill As TrkCBWholeBill
        ' CType throws InvalidCastException unless oOrderBill is a TrkCBWholeBill.
        objBill = CType(oOrderBill, TrkCBWholeBill)
        ' When the address does not load, the bill is left unchanged and False is returned.
        If Not objAddress.LoadFromDB(CInt(G_objService.SB_MyVal(strAddressID))) Then
            Return False
        End If
        objBill.Obj_Shipper.ShipperPersonNo = objAddress.AddressContact
        objBill.Obj_Shipper.Shippertel = objAddress.AddressTel
        ' The address's mobile number is written into the shipper fax field.
        objBill.Obj_Shipper.ShipperFax = objAddress.AddressMobile

        ' The address's province, city and area numbers become the bill's load location.
        objBill.Obj_Port.LoadProvinceNo = objAddress.ProvinceNo
        objBill.Obj_Port.LoadCityNo = objAddress.CityNo
        objBill.Obj_Port.LoadAreaNo = objAddress.AreaNo
        objBill.Obj_Shipper.Shipper = objAddress.DeliverAddress

        Return True
    End Function
    Public Function MakeAddrConsignee(oOrderBill As Object, strAddressID As String) As Boolean

        Dim objAddress As New AWSvcMain.TsObjAddress
        objAddress.SetService(G_objService)
        Dim objBill As TrkCBWholeBill
        ' Same cast, and same unchanged-bill-on-failure behaviour, as in MakeAddrShipper.
        objBill = CType(oOrderBill, TrkCBWholeBill)
        If Not objAddress.LoadFromDB(CInt(G_objService.SB_MyVal(strAddressID))) Then
            Return False
        End If
        objBill.Obj_Shipper.ConsigneePerson = objAddress.AddressContact
        objBill.Obj_Shipper.ConsigneeTel = objAddress.AddressTel
        ' The mobile number is written into ConsigneeTax.
        objBill.Obj_Shipper.ConsigneeTax = objAddress.AddressMobile

        ' These mirror the Load fields set by MakeAddrShipper, filling the destination location
        ' instead.
        objBill.Obj_Port.DestProvinceNo = objAddress.ProvinceNo
        objBill.Obj_Port.DestCityNo = objAddress.CityNo
        objBill.Obj_Port.DestAreaNo = objAddress.AreaNo
        objBill.Obj_Shipper.Consignee = objAddress.DeliverAddress

        Return True
    End Function

End Class
