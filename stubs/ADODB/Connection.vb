' Stand-in for ADODB and SQL Server: a Connection opens the SQLite file that its connection string
' names (Data Source=...), turns the T-SQL that the project sends into SQLite and runs it, taking
' parameter values as @p0, @p1, ...
Imports Microsoft.Data.Sqlite

Public Class Connection
    Private oConn As SqliteConnection

    Public Sub Open(ByVal ConnectionString As String)
        oConn = New SqliteConnection(ConnectionString)
        oConn.Open()
    End Sub

    ''' <summary>1 while open, 0 otherwise (adStateOpen, adStateClosed).</summary>
    Public ReadOnly Property State() As Integer
        Get
            Return If(oConn IsNot Nothing AndAlso oConn.State = ConnectionState.Open, 1, 0)
        End Get
    End Property

    ''' <summary>
    ''' Runs a statement or a ";"-separated batch and returns the last result that has columns (an
    ''' empty recordset when none has).
    ''' </summary>
    Public Function Execute(ByVal CommandText As String, Optional ByVal Parameters() As Object = Nothing) As Recordset
        Dim oRs As New Recordset
        Using oCmd As SqliteCommand = oConn.CreateCommand()
            oCmd.CommandText = ToSQLite(CommandText)
            If Parameters IsNot Nothing Then
                For i As Integer = 0 To Parameters.Length - 1
                    ' Parameters bind by position as @p0, @p1 and so on; ADO's Connection.Execute
                    ' takes no parameter array, and its second argument is the RecordsAffected
                    ' count.
                    oCmd.Parameters.AddWithValue("@p" & i, ToDbValue(Parameters(i)))
                Next
            End If
            Using oReader As SqliteDataReader = oCmd.ExecuteReader()
                Do
                    If oReader.FieldCount > 0 Then
                        oRs = New Recordset
                        For i As Integer = 0 To oReader.FieldCount - 1
                            oRs.strNames.Add(oReader.GetName(i))
                        Next
                        While oReader.Read()
                            Dim oRow(oReader.FieldCount - 1) As Object
                            oReader.GetValues(oRow)
                            oRs.oRows.Add(oRow)
                        End While
                    End If
                Loop While oReader.NextResult()
            End Using
        End Using
        ' When a batch yields several result sets, this stub returns the last one with columns,
        ' whereas ADO returns the first and reaches later ones through NextRecordset; a statement
        ' without a result set gives an empty open recordset here, where ADO returns a closed one.
        Return oRs
    End Function

    Private Shared Function ToDbValue(ByVal v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss")
        If TypeOf v Is Decimal Then Return CDbl(v)
        If TypeOf v Is [Enum] Then Return CInt(v)
        Return v
    End Function

    ''' <summary>
    ''' Rewrites the T-SQL constructs that the project uses into SQLite. String literals are masked
    ''' first, so nothing inside them changes.
    ''' </summary>
    Public Shared Function ToSQLite(ByVal strSQL As String) As String
        Dim oLits As New List(Of String)
        Const LIT As String = "\x01\d+\x01"
        Const O As RegexOptions = RegexOptions.IgnoreCase Or RegexOptions.Singleline
        Dim s As String = Regex.Replace(strSQL, "'(?:[^']|'')*'", Function(m)
                                                                     oLits.Add(m.Value)
                                                                     Return ChrW(1) & (oLits.Count - 1) & ChrW(1)
                                                                 End Function)
        s = Regex.Replace(s, "\bisnull\s*\(", "ifnull(", O)
        s = Regex.Replace(s, "\bgetdate\s*\(\s*\)", "'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "'", O)
        s = Regex.Replace(s, "@@identity\b", "last_insert_rowid()", O)
        Dim m1 As Match = Regex.Match(s, "\bdatediff\s*\(\s*(hh|hour)\s*,", O)
        While m1.Success
            Dim oArgs As List(Of String) = SplitArgs(s, m1.Index + m1.Length)
            Dim lEnd As Integer = CInt(oArgs(2))
            s = s.Substring(0, m1.Index) & "cast((julianday(" & oArgs(1) & ")-julianday(" & oArgs(0) & "))*24 as integer)" & s.Substring(lEnd + 1)
            m1 = Regex.Match(s, "\bdatediff\s*\(\s*(hh|hour)\s*,", O)
        End While
        s = Regex.Replace(s, "\+(?=\s*(" & LIT & "|char\s*\())", "||", O)
        s = Regex.Replace(s, "(?<=(" & LIT & "|char\s*\(\s*\d+\s*\))\s*)\+", "||", O)
        s = Regex.Replace(s, "^(\s*select\s+)(.*?)(\s+from\s+.*?)\s*for\s+xml\s+path\s*\(\s*" & LIT & "\s*\)\s*$", "$1group_concat($2, '')$3", O)
        Dim m2 As Match = Regex.Match(s, "\bselect\s+(distinct\s+)?top\s+(\d+)\s+", O)
        If m2.Success Then
            s = s.Substring(0, m2.Index) & "select " & m2.Groups(1).Value & s.Substring(m2.Index + m2.Length).TrimEnd(" "c, ";"c, vbCr, vbLf, vbTab) & " LIMIT " & m2.Groups(2).Value
        End If
        s = Regex.Replace(s, "\bdelete\s+(?!from\b)(\w+)\s+where\b", "Delete From $1 Where", O)
        s = Regex.Replace(s, "\b(update\s+(\w+)\s+set\s+.*?\s+from\s+)(.*?)(\s+where\b)", Function(m)
                                                                                              Dim oTabs = m.Groups(3).Value.Split(","c).Where(Function(t) Not String.Equals(t.Trim(), m.Groups(2).Value, StringComparison.OrdinalIgnoreCase))
                                                                                              Return m.Groups(1).Value & String.Join(",", oTabs) & m.Groups(4).Value
                                                                                          End Function, O)
        Return Regex.Replace(s, LIT, Function(m) oLits(CInt(m.Value.Trim(ChrW(1)))))
    End Function

    ''' <summary>The two arguments that follow lStart up to the closing parenthesis, and its index.</summary>
    Private Shared Function SplitArgs(ByVal s As String, ByVal lStart As Integer) As List(Of String)
        Dim oArgs As New List(Of String)
        Dim lDepth As Integer = 0
        Dim lFrom As Integer = lStart
        For i As Integer = lStart To s.Length - 1
            Select Case s(i)
                Case "("c : lDepth += 1
                Case ")"c
                    If lDepth = 0 Then
                        oArgs.Add(s.Substring(lFrom, i - lFrom))
                        oArgs.Add(CStr(i))
                        Return oArgs
                    End If
                    lDepth -= 1
                Case ","c
                    If lDepth = 0 Then oArgs.Add(s.Substring(lFrom, i - lFrom)) : lFrom = i + 1
            End Select
        Next
        Throw New ArgumentException("Unclosed datediff: " & s)
    End Function
End Class
