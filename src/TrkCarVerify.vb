' Extends the base TrkCarVerify type without adding or overriding any members.
Imports System.Data.SqlClient

Imports Fennoza

Public Class TrkCarVerify
Inherits AWTruckBase.TrkCarVerify

End Class
