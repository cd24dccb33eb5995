' A stand-in for SQL Server, not SQL Server itself. It listens on 127.0.0.1, speaks the part of TDS 7.4
' that System.Data.SqlClient sends (PRELOGIN without encryption, LOGIN7, SQL batches and RPC
' sp_executesql) and hands every statement on to PostgreSQL through Npgsql, after translating the few
' T-SQL forms the project's SQL uses. Settings (environment): TDS_PORT (1433), PG_HOST (127.0.0.1) and
' PG_PORT (5432); the database, user and password are the ones the client logs in with.

Module Program

    ReadOnly PgHost As String = Setting("PG_HOST", "127.0.0.1"), PgPort As String = Setting("PG_PORT", "5432")
    ReadOnly Prepared As New HashSet(Of String)
    ' What the T-SQL needs and PostgreSQL lacks: + on strings and STR(n), made once in each database.
    Const SetupSql As String = "DO $$BEGIN IF NOT EXISTS (SELECT 1 FROM pg_operator WHERE oprname='+' AND oprleft='text'::regtype " &
        "AND oprright='text'::regtype) THEN CREATE OPERATOR + (LEFTARG=text, RIGHTARG=text, FUNCTION=textcat); END IF; END$$;" &
        "CREATE OR REPLACE FUNCTION str(float8) RETURNS text LANGUAGE sql IMMUTABLE AS 'SELECT lpad(round($1)::text, 10)'"

    Function Setting(ByVal Name As String, ByVal DefaultValue As String) As String
        Return If(Environment.GetEnvironmentVariable(Name), DefaultValue)
    End Function

    Sub Main()
        Dim Listener As New TcpListener(IPAddress.Loopback, CInt(Setting("TDS_PORT", "1433")))
        Listener.Start()
        Console.WriteLine("SQL Server stand-in on 127.0.0.1:" & Setting("TDS_PORT", "1433") & ", PostgreSQL at " & PgHost & ":" & PgPort)
        Do
            Dim Client As TcpClient = Listener.AcceptTcpClient()
            Dim T As New Thread(Sub() Call New Session(Client).Run()) With {.IsBackground = True}
            T.Start()
        Loop
    End Sub

    ''' <summary>
    ''' The T-SQL forms PostgreSQL lacks: IsNull(a, b), Convert(varchar(n), x) and ##name tables.
    ''' </summary>
    Function Translate(ByVal Sql As String) As String
        Sql = Regex.Replace(Sql, "\bIsNull\s*\(", "COALESCE(", RegexOptions.IgnoreCase)
        Sql = Regex.Replace(Sql, "\bConvert\s*\(\s*(varchar\s*\(\s*\d+\s*\))\s*,\s*([^()]+?)\s*\)", "CAST($2 AS $1)", RegexOptions.IgnoreCase)
        Return Regex.Replace(Sql, "##\w+", """$0""")
    End Function

    ''' <summary>
    ''' One client connection and the PostgreSQL connection that serves it.
    ''' </summary>
    Class Session
        ReadOnly Client As TcpClient, Net As NetworkStream
        ReadOnly Out As New MemoryStream
        ReadOnly W As New BinaryWriter(Out)
        ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
        Dim Pg As NpgsqlConnection

        Sub New(ByVal C As TcpClient)
            Client = C
            Net = C.GetStream()
        End Sub

        Sub Run()
            Try
                Do
                    Dim Type As Byte, Msg As Byte() = ReadMessage(Type)
                    If Msg Is Nothing Then Exit Do
                    Select Case Type
                        Case &H12 ' PRELOGIN: version 15.0.2000, encryption not supported, no instance, no MARS
                            W.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2, 0, 0})
                            Flush()
                        Case &H10
                            If Not Login(Msg) Then Exit Do
                        Case &H1 ' SQL batch, after its ALL_HEADERS
                            Dim Start As Integer = BitConverter.ToInt32(Msg, 0)
                            Execute(Encoding.Unicode.GetString(Msg, Start, Msg.Length - Start), Nothing, False)
                        Case &H3
                            Rpc(Msg)
                    End Select ' attention and anything else are ignored
                Loop
            Catch Ex As Exception
            Finally
                If Pg IsNot Nothing Then Pg.Dispose()
                Client.Close()
            End Try
        End Sub

        Function ReadExact(ByVal N As Integer) As Byte()
            Dim Buf(N - 1) As Byte, Off As Integer = 0
            While Off < N
                Dim Got As Integer = Net.Read(Buf, Off, N - Off)
                If Got = 0 Then Return Nothing
                Off += Got
            End While
            Return Buf
        End Function

        ''' <summary>
        ''' One request: the bodies of its packets up to the one with the end-of-message bit.
        ''' </summary>
        Function ReadMessage(ByRef Type As Byte) As Byte()
            Dim Ms As New MemoryStream
            Do
                Dim Head As Byte() = ReadExact(8)
                If Head Is Nothing Then Return Nothing
                Dim Body As Byte() = ReadExact(Head(2) * 256 + Head(3) - 8)
                If Body Is Nothing Then Return Nothing
                Type = Head(0)
                Ms.Write(Body, 0, Body.Length)
                If (Head(1) And 1) = 1 Then Return Ms.ToArray()
            Loop
        End Function

        ''' <summary>
        ''' Sends the tokens written so far as one response, in packets of at most 4096 bytes.
        ''' </summary>
        Sub Flush()
            Dim Data As Byte() = Out.ToArray(), Off As Integer = 0, Id As Integer = 1, Last As Boolean
            Out.SetLength(0)
            Do
                Dim N As Integer = Math.Min(4088, Data.Length - Off)
                Last = Off + N = Data.Length
                Net.Write(New Byte() {4, If(Last, 1, 0), (N + 8) >> 8, (N + 8) And 255, 0, 0, Id And 255, 0}, 0, 8)
                Net.Write(Data, Off, N)
                Off += N
                Id += 1
            Loop Until Last
        End Sub

        Sub BVarChar(ByVal S As String)
            W.Write(CByte(S.Length))
            W.Write(Encoding.Unicode.GetBytes(S))
        End Sub

        Sub Done(ByVal Token As Byte, ByVal Status As Integer, ByVal Count As Long)
            W.Write(Token)
            W.Write(CUShort(Status))
            W.Write(CUShort(0))
            W.Write(Count)
        End Sub

        Sub ErrorToken(ByVal Number As Integer, ByVal Cls As Byte, ByVal Text As String)
            Text = Left(Text, 2000)
            W.Write(CByte(&HAA))
            W.Write(CUShort(4 + 1 + 1 + 2 + Text.Length * 2 + 1 + 2 * 8 + 1 + 4))
            W.Write(Number)
            W.Write(CByte(1))
            W.Write(Cls)
            W.Write(CUShort(Text.Length))
            W.Write(Encoding.Unicode.GetBytes(Text))
            BVarChar("stand-in")
            BVarChar("")
            W.Write(1)
        End Sub

        ''' <summary>
        ''' LOGIN7: opens PostgreSQL with the client's database, user and password, and answers
        ''' LOGINACK (TDS 7.4), the database and collation ENVCHANGEs and DONE.
        ''' </summary>
        Function Login(ByVal M As Byte()) As Boolean
            Dim Field = Function(At As Integer) Encoding.Unicode.GetString(M, BitConverter.ToUInt16(M, At), BitConverter.ToUInt16(M, At + 2) * 2)
            Dim Pw As Byte() = New Byte(BitConverter.ToUInt16(M, 46) * 2 - 1) {}
            For i As Integer = 0 To Pw.Length - 1 ' undoes the nibble swap and XOR 0xA5 of TDS
                Dim B As Integer = M(BitConverter.ToUInt16(M, 44) + i) Xor &HA5
                Pw(i) = CByte(((B And 15) << 4) Or (B >> 4))
            Next
            Dim Database As String = Field(68)
            Try
                Pg = New NpgsqlConnection(New NpgsqlConnectionStringBuilder With {.Host = PgHost, .Port = CInt(PgPort), .Database = Database,
                    .Username = Field(40), .Password = Encoding.Unicode.GetString(Pw)}.ConnectionString)
                Pg.Open()
                SyncLock Prepared
                    If Not Prepared.Contains(Database) Then
                        Call New NpgsqlCommand(SetupSql, Pg).ExecuteNonQuery()
                        Prepared.Add(Database)
                    End If
                End SyncLock
            Catch Ex As Exception
                ErrorToken(18456, 14, Ex.Message)
                Done(&HFD, 2, 0)
                Flush()
                Return False
            End Try
            Const Prog As String = "SQL Server stand-in"
            W.Write(CByte(&HAD))
            W.Write(CUShort(1 + 4 + 1 + Prog.Length * 2 + 4))
            W.Write(New Byte() {1, &H74, 0, 0, 4})
            BVarChar(Prog)
            W.Write(New Byte() {15, 0, 7, &HD0})
            W.Write(CByte(&HE3))
            W.Write(CUShort(3 + Database.Length * 2))
            W.Write(CByte(1))
            BVarChar(Database)
            BVarChar("")
            W.Write(New Byte() {&HE3, 8, 0, 7, 5})
            W.Write(Collation)
            W.Write(CByte(0))
            Done(&HFD, 0, 0)
            Flush()
            Return True
        End Function

        ''' <summary>
        ''' RPC sp_executesql (ProcID 10): its statement, then its named parameters.
        ''' </summary>
        Sub Rpc(ByVal M As Byte())
            Dim Values As New List(Of Object), Params As New List(Of NpgsqlParameter)
            Try
                Dim P As Integer = BitConverter.ToInt32(M, 0), NameLen As Integer = BitConverter.ToUInt16(M, P)
                If NameLen <> &HFFFF OrElse BitConverter.ToUInt16(M, P + 2) <> 10 Then Throw New NotSupportedException("only sp_executesql is served")
                P += 6
                While P < M.Length
                    Dim Name As String = Encoding.Unicode.GetString(M, P + 1, M(P) * 2)
                    P += 2 + M(P) * 2
                    Values.Add(ReadValue(M, P))
                    If Values.Count > 2 Then Params.Add(New NpgsqlParameter(Name.TrimStart("@"c), Values(Values.Count - 1)))
                End While
            Catch Ex As Exception
                ErrorToken(50000, 16, Ex.Message)
                Done(&HFE, 2, 0)
                Flush()
                Return
            End Try
            Execute(CStr(Values(0)), Params, True)
        End Sub

        ''' <summary>
        ''' One parameter value: INTN, FLTN, BITN, DECIMALN/NUMERICN, NVARCHAR (also as PLP) or NTEXT.
        ''' </summary>
        Function ReadValue(ByVal M As Byte(), ByRef P As Integer) As Object
            Dim Type As Byte = M(P), Len As Integer
            Select Case Type
                Case &H26, &H6D, &H68
                    Len = M(P + 2)
                    P += 3 + Len
                    If Len = 0 Then Return DBNull.Value
                    If Type = &H68 Then Return M(P - 1) <> 0
                    If Type = &H6D Then Return If(Len = 4, CDbl(BitConverter.ToSingle(M, P - 4)), BitConverter.ToDouble(M, P - 8))
                    Select Case Len
                        Case 1 : Return CInt(M(P - 1))
                        Case 2 : Return CInt(BitConverter.ToInt16(M, P - 2))
                        Case 4 : Return BitConverter.ToInt32(M, P - 4)
                        Case Else : Return BitConverter.ToInt64(M, P - 8)
                    End Select
                Case &H6A, &H6C
                    Dim Scale As Byte = M(P + 3)
                    Len = M(P + 4)
                    P += 5 + Len
                    If Len = 0 Then Return DBNull.Value
                    Dim Mag(15) As Byte
                    Array.Copy(M, P - Len + 1, Mag, 0, Len - 1)
                    Return New Decimal(BitConverter.ToInt32(Mag, 0), BitConverter.ToInt32(Mag, 4), BitConverter.ToInt32(Mag, 8), M(P - Len) = 0, Scale)
                Case &HE7
                    Dim Max As Integer = BitConverter.ToUInt16(M, P + 1)
                    P += 8
                    If Max <> &HFFFF Then
                        Len = BitConverter.ToUInt16(M, P)
                        P += 2
                        If Len = &HFFFF Then Return DBNull.Value
                        P += Len
                        Return Encoding.Unicode.GetString(M, P - Len, Len)
                    End If
                    P += 8 ' PLP: total length, then chunks up to one of length 0
                    If BitConverter.ToInt64(M, P - 8) = -1 Then Return DBNull.Value
                    Dim Text As New MemoryStream
                    Do
                        Len = BitConverter.ToInt32(M, P)
                        Text.Write(M, P + 4, Len)
                        P += 4 + Len
                    Loop Until Len = 0
                    Return Encoding.Unicode.GetString(Text.ToArray())
                Case &H63 ' NTEXT, as SqlClient sends a statement of over 4000 characters: max length, collation, length
                    Len = BitConverter.ToInt32(M, P + 10)
                    P += 14
                    If Len = -1 Then Return DBNull.Value
                    P += Len
                    Return Encoding.Unicode.GetString(M, P - Len, Len)
                Case Else
                    Throw New NotSupportedException("TDS type 0x" & Hex(Type) & " is not served")
            End Select
        End Function

        ''' <summary>
        ''' Runs Sql on PostgreSQL: each result with columns comes back as COLMETADATA and ROWs
        ''' with a DONE (DONEINPROC in an RPC), an error as an ERROR token, then the final DONE or
        ''' RETURNSTATUS and DONEPROC.
        ''' </summary>
        Sub Execute(ByVal Sql As String, ByVal Params As List(Of NpgsqlParameter), ByVal Rpc As Boolean)
            Dim Status As Integer = &H10, Count As Long = 0
            Try
                Using Cmd As New NpgsqlCommand(Translate(Sql), Pg)
                    If Params IsNot Nothing Then Cmd.Parameters.AddRange(Params.ToArray())
                    Using R As NpgsqlDataReader = Cmd.ExecuteReader()
                        Do
                            If R.FieldCount > 0 Then Done(If(Rpc, &HFF, &HFD), &H11, Result(R))
                        Loop While R.NextResult()
                        Count = Math.Max(R.RecordsAffected, 0)
                    End Using
                End Using
            Catch Ex As Exception
                ErrorToken(50000, 16, Ex.Message)
                Status = 2
            End Try
            If Rpc Then
                W.Write(CByte(&H79))
                W.Write(0)
            End If
            Done(If(Rpc, &HFE, &HFD), Status, Count)
            Flush()
        End Sub

        ''' <summary>
        ''' COLMETADATA and one ROW a row: int as INTN 4, bigint as INTN 8, numeric and float as
        ''' FLTN 8, boolean as BITN, anything else as NVARCHAR. Returns the number of rows.
        ''' </summary>
        Function Result(ByVal R As NpgsqlDataReader) As Long
            Dim Kinds(R.FieldCount - 1) As Char, Rows As Long = 0
            W.Write(CByte(&H81))
            W.Write(CUShort(R.FieldCount))
            For i As Integer = 0 To R.FieldCount - 1
                Dim T As Type = R.GetFieldType(i)
                W.Write(0)
                W.Write(CUShort(1))
                If T Is GetType(Integer) OrElse T Is GetType(Short) Then
                    Kinds(i) = "I"c
                    W.Write(New Byte() {&H26, 4})
                ElseIf T Is GetType(Long) Then
                    Kinds(i) = "L"c
                    W.Write(New Byte() {&H26, 8})
                ElseIf T Is GetType(Decimal) OrElse T Is GetType(Double) OrElse T Is GetType(Single) Then
                    Kinds(i) = "F"c
                    W.Write(New Byte() {&H6D, 8})
                ElseIf T Is GetType(Boolean) Then
                    Kinds(i) = "B"c
                    W.Write(New Byte() {&H68, 1})
                Else
                    Kinds(i) = "S"c
                    W.Write(New Byte() {&HE7, &H40, &H1F})
                    W.Write(Collation)
                End If
                BVarChar(R.GetName(i))
            Next
            While R.Read()
                W.Write(CByte(&HD1))
                For i As Integer = 0 To R.FieldCount - 1
                    If R.IsDBNull(i) Then
                        If Kinds(i) = "S"c Then W.Write(CUShort(&HFFFF)) Else W.Write(CByte(0))
                        Continue For
                    End If
                    Select Case Kinds(i)
                        Case "I"c : W.Write(CByte(4)) : W.Write(Convert.ToInt32(R.GetValue(i)))
                        Case "L"c : W.Write(CByte(8)) : W.Write(R.GetInt64(i))
                        Case "F"c : W.Write(CByte(8)) : W.Write(Convert.ToDouble(R.GetValue(i)))
                        Case "B"c : W.Write(CByte(1)) : W.Write(R.GetBoolean(i))
                        Case Else
                            Dim B As Byte() = Encoding.Unicode.GetBytes(Convert.ToString(R.GetValue(i), CultureInfo.InvariantCulture))
                            W.Write(CUShort(B.Length))
                            W.Write(B)
                    End Select
                Next
                Rows += 1
            End While
            Return Rows
        End Function

    End Class

End Module
