' Replaces the base detail save so that each successful save, and MakeTotal given a detail ID,
' recalculates the parent pallet's totals through TrkPallet.MakeTotal.
Imports System
Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase
Public Class TrkPalletDtl
    Inherits Fennoza.AWTruckBase.TrkPalletDtl

    Public Function SaveToDB() As Boolean
        If MyBase.SaveToDB Then
            If TrkPalletID >= 1 Then
				Dim myMaster As New TrkPallet
				myMaster.SetService(G_objService)
				myMaster.MakeTotal(TrkPalletID)
            End If
            Return True
        End If
        Return False
    End Function

    Public Sub MakeTotal(lMyTrkPalltDtlID As Integer)
        Dim myMaster As TrkPallet
        If lMyTrkPalltDtlID < 1 Then
            Exit Sub
        End If
        ' Loading overwrites this object's fields with the stored row before its pallet ID is
        ' read.
        If LoadFromDB(lMyTrkPalltDtlID) Then
            If TrkPalletID > 0 Then
                myMaster = New TrkPallet
                myMaster.SetService(G_objService)
                myMaster.MakeTotal(TrkPalletID)
            End If
        End If
    End Sub

End Class
