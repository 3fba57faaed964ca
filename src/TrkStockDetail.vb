' Saves and deletes stock detail rows, then rolls their totals upward. After each successful base
' save or delete, the owning stock item and, when linked, the transport item recompute their sums
' from the detail table. The stock item in turn re-totals its stock and its cargo item. Parent IDs
' must be read before a delete, since the row they come from is gone afterward.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase

Public Class TrkStockDetail
	Inherits AWTruckBase.TrkStockDetail

    ''' <summary>
    ''' On add, the three parent IDs must be at least 1 and the quantity must be nonzero, so
    ''' negative quantities pass. Edits skip these checks.
    ''' </summary>
    Public Function SaveToDB() As Boolean
        Dim oStockItem As TrkStockItem
        Dim oTransItem As TrkTransItem

        If ObjStatus = SysConst.SysObjStatusConstants.G_Const_Add Then
            If TrkCargoItemID < 1 Then
                ErrorMessage = "TrkCargoItemID不能为空!"
                Return False
            End If
            If TrkStockItemID < 1 Then
                ErrorMessage = "TrkStockItemID不能为空!"
                Return False
            End If
            If TrkStockID < 1 Then
                ErrorMessage = "TrkStockID不能为空!"
                Return False
            End If
            If StockDtlQty = 0 Then
                ErrorMessage = "入库明细数量不能为空!"
                Return False
            End If
        End If

        ' Totals are recomputed only after the base save succeeds, so a failed save leaves parent
        ' sums untouched.
        If MyBase.SaveToDB() = True Then
            If TrkStockItemID >= 1 Then
                oStockItem = New TrkStockItem
                oStockItem.SetService(G_objService)
                oStockItem.MakeTotal(TrkStockItemID)
            End If

            If TrkTransItemID >= 1 Then
                oTransItem = New TrkTransItem
                oTransItem.SetService(G_objService)
                oTransItem.MakeTotal(TrkTransItemID)
            End If

            Return True
        Else
            Return False
        End If
    End Function


    Function Delete(ByVal lMyTrkStockDetailID As Integer) As Boolean
        Dim nTrkTransItemID As Integer
        Dim nCargoItemID As Integer
        Dim nStockItemID As Integer
        Dim nStockID As Integer

        Dim oTransItem As TrkTransItem
        Dim oStockItem As TrkStockItem

        ' The row is loaded first so its parent IDs can be kept in locals before the base delete
        ' removes it.
        If LoadFromDB(lMyTrkStockDetailID) = True Then
            nTrkTransItemID = TrkTransItemID
            nCargoItemID = TrkCargoItemID
            nStockItemID = TrkStockItemID
            nStockID = TrkStockID
            If MyBase.Delete(lMyTrkStockDetailID) = True Then
                If nTrkTransItemID >= 1 Then
                    oTransItem = New TrkTransItem
                    oTransItem.SetService(G_objService)
                    oTransItem.MakeTotal(nTrkTransItemID)
                End If
                If nStockItemID >= 1 Then
                    oStockItem = New TrkStockItem
                    oStockItem.SetService(G_objService)
                    oStockItem.MakeTotal(nStockItemID)
                End If

                Return True
            End If
        End If

        Return False
    End Function


End Class
