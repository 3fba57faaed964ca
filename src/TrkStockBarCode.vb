' Declares a stock barcode class that adds nothing to its inherited base.
Option Strict Off
Option Explicit On

Imports ADODB
Imports Fennoza.AWSysBase

Public Class TrkStockBarCode
	Inherits AWTruckBase.TrkStockBarCode
	
End Class
