' Copies trace values between two trace objects.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Fennoza.AWSysBase
Imports Fennoza.AWTruckBase

Public Class TrkTrace
	Inherits AWTruckBase.TrkTrace


    ''' <summary>
    ''' Copies nine fields from oSource onto oDest without touching the instance it is called on.
    ''' Any field not listed keeps oDest's value.
    ''' </summary>
    Public Sub MakeCopy(ByVal oSource As TrkTrace, ByVal oDest As TrkTrace)
        oDest.TraceFromType = oSource.TraceFromType
        oDest.TraceNote = oSource.TraceNote
        oDest.TrcLongitude = oSource.TrcLongitude
        oDest.TrcLatitude = oSource.TrcLatitude
        oDest.TraceAddress = oSource.TraceAddress
        oDest.MakingDate = oSource.MakingDate
        oDest.MakingPersonNo = oSource.MakingPersonNo
        oDest.MakingWX = oSource.MakingWX
        oDest.TraceVisType = oSource.TraceVisType
    End Sub

End Class
