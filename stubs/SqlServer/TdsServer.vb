' Stand-in for SQL Server, which can't be had here. A small server for the part of the TDS protocol
' that System.Data.SqlClient sends: pre-login (no encryption), login, SQL batches and RPC calls,
' both sp_executesql and stored procedures called by name. It hands every statement to PostgreSQL
' through Npgsql, where the stored procedures are functions of the same name (schema.sql).
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Npgsql
Imports NpgsqlTypes

Module TdsServer
    ''' <summary>
    ''' SqlServerStandIn port "PostgreSQL connection string": serves each client on localhost in a
    ''' thread of its own, with a PostgreSQL connection of its own.
    ''' </summary>
    Sub Main(ByVal args() As String)
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance)
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("SQL Server stand-in on localhost," & args(0))
        Do
            Dim session As New TdsSession(listener.AcceptTcpClient(), args(1))
            Dim thSession As New Thread(AddressOf session.Run)
            thSession.IsBackground = True
            thSession.Start()
        Loop
    End Sub
End Module

''' <summary>
''' A TDS data type as the type info of a column or parameter gives it. Length is the byte count
''' of the fixed-length types, the maximum length of the string types, &HFFFF for (MAX).
''' </summary>
Friend Class TdsType
    Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, DATETIMN As Byte = &H6F
    Public Const BIGVARCHR As Byte = &HA7, BIGCHAR As Byte = &HAF, NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF
    ''' Latin1_General_CI_AS: code page 1252 for the 8-bit string types.
    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Type As Byte
    Public Length As Integer
    Public Collation As Byte() = DefaultCollation

    Public ReadOnly Property IsString As Boolean
        Get
            Return Type = BIGVARCHR OrElse Type = BIGCHAR OrElse Type = NVARCHAR OrElse Type = NCHAR
        End Get
    End Property

    Public ReadOnly Property TextEncoding As Encoding
        Get
            Return If(Type = NVARCHAR OrElse Type = NCHAR, Encoding.Unicode, Encoding.GetEncoding(1252))
        End Get
    End Property

    ''' <summary>
    ''' The TDS type in which a PostgreSQL column of this .NET type is sent; text for all others.
    ''' </summary>
    Public Shared Function ForColumn(ByVal tField As Type) As TdsType
        Select Case tField
            Case GetType(Short) : Return New TdsType With {.Type = INTN, .Length = 2}
            Case GetType(Integer) : Return New TdsType With {.Type = INTN, .Length = 4}
            Case GetType(Long) : Return New TdsType With {.Type = INTN, .Length = 8}
            Case GetType(Boolean) : Return New TdsType With {.Type = BITN, .Length = 1}
            Case GetType(Single), GetType(Double), GetType(Decimal) : Return New TdsType With {.Type = FLTN, .Length = 8}
            Case GetType(Date) : Return New TdsType With {.Type = DATETIMN, .Length = 8}
            Case Else : Return New TdsType With {.Type = NVARCHAR, .Length = &HFFFF}
        End Select
    End Function

    Public Shared Function Read(ByVal r As BinaryReader) As TdsType
        Dim t As New TdsType With {.Type = r.ReadByte()}
        Select Case t.Type
            Case INTN, BITN, FLTN, DATETIMN
                t.Length = r.ReadByte()
            Case BIGVARCHR, BIGCHAR, NVARCHAR, NCHAR
                t.Length = r.ReadUInt16()
                t.Collation = r.ReadBytes(5)
            Case Else
                Throw New NotSupportedException("The SQL Server stand-in does not know the TDS type " & t.Type & ".")
        End Select
        Return t
    End Function

    Public Sub Write(ByVal w As BinaryWriter)
        w.Write(Type)
        If IsString Then
            w.Write(CUShort(Length))
            w.Write(Collation)
        Else
            w.Write(CByte(Length))
        End If
    End Sub

    ''' <summary>
    ''' Reads a value of this type: DBNull for NULL, else the .NET value.
    ''' </summary>
    Public Function ReadValue(ByVal r As BinaryReader) As Object
        If Length = &HFFFF Then
            ' PLP: the total length, then chunks, each with its length, up to a chunk of 0.
            If r.ReadUInt64() = ULong.MaxValue Then Return DBNull.Value
            Dim msText As New MemoryStream
            Dim iChunk As Integer = r.ReadInt32()
            While iChunk > 0
                msText.Write(r.ReadBytes(iChunk))
                iChunk = r.ReadInt32()
            End While
            Return TextEncoding.GetString(msText.ToArray())
        ElseIf IsString Then
            Dim iBytes As Integer = r.ReadUInt16()
            If iBytes = &HFFFF Then Return DBNull.Value
            Return TextEncoding.GetString(r.ReadBytes(iBytes))
        End If
        Dim iLength As Integer = r.ReadByte()
        If iLength = 0 Then Return DBNull.Value
        Select Case Type
            Case BITN : Return r.ReadByte() <> 0
            Case FLTN : Return If(iLength = 4, CDbl(r.ReadSingle()), r.ReadDouble())
            Case DATETIMN
                If iLength = 4 Then Return #1/1/1900#.AddDays(r.ReadUInt16()).AddMinutes(r.ReadUInt16())
                Return #1/1/1900#.AddDays(r.ReadInt32()).AddMilliseconds(r.ReadUInt32() * 10.0 / 3)
            Case Else
                Select Case iLength
                    Case 1 : Return CInt(r.ReadByte())
                    Case 2 : Return CInt(r.ReadInt16())
                    Case 4 : Return r.ReadInt32()
                    Case Else : Return r.ReadInt64()
                End Select
        End Select
    End Function

    Public Sub WriteValue(ByVal w As BinaryWriter, ByVal oValue As Object)
        Dim bNull As Boolean = oValue Is Nothing OrElse IsDBNull(oValue)
        If IsString Then
            Dim abText As Byte() = If(bNull, Nothing, TextEncoding.GetBytes(oValue.ToString()))
            If Length = &HFFFF Then
                If bNull Then
                    w.Write(ULong.MaxValue)
                Else
                    w.Write(CULng(abText.Length))
                    If abText.Length > 0 Then
                        w.Write(abText.Length)
                        w.Write(abText)
                    End If
                    w.Write(0)
                End If
            ElseIf bNull Then
                w.Write(UShort.MaxValue)
            Else
                w.Write(CUShort(abText.Length))
                w.Write(abText)
            End If
            Return
        End If
        If bNull Then
            w.Write(CByte(0))
            Return
        End If
        w.Write(CByte(Length))
        Select Case Type
            Case BITN : w.Write(CByte(If(CBool(oValue), 1, 0)))
            Case FLTN : w.Write(CDbl(oValue))
            Case DATETIMN
                Dim daValue As Date = CDate(oValue)
                w.Write((daValue.Date - #1/1/1900#).Days)
                w.Write(CUInt(Math.Round(daValue.TimeOfDay.TotalMilliseconds * 3 / 10)))
            Case Else
                Select Case Length
                    Case 1 : w.Write(CByte(oValue))
                    Case 2 : w.Write(CShort(oValue))
                    Case 4 : w.Write(CInt(oValue))
                    Case Else : w.Write(CLng(oValue))
                End Select
        End Select
    End Sub
End Class

''' <summary>
''' A parameter of an RPC call.
''' </summary>
Friend Class RpcParameter
    Public Name As String
    Public IsOutput As Boolean
    Public Type As TdsType
    Public Value As Object

    ''' <summary>
    ''' The parameter as Npgsql passes it. Text goes as PostgreSQL's unknown type, so that the
    ''' server converts it to the type of the column or argument, as SQL Server converts strings.
    ''' </summary>
    Public Function ToNpgsql() As NpgsqlParameter
        Dim npgParameter As New NpgsqlParameter(Name.TrimStart("@"c), Value)
        If Type.IsString OrElse IsDBNull(Value) Then npgParameter.NpgsqlDbType = NpgsqlDbType.Unknown
        Return npgParameter
    End Function
End Class

''' <summary>
''' One client connection: reads its TDS messages and answers each.
''' </summary>
Friend Class TdsSession
    Private Const PacketSize As Integer = 4096
    Private Const DONE_MORE As Integer = &H1, DONE_ERROR As Integer = &H2, DONE_COUNT As Integer = &H10

    Private ReadOnly m_Client As TcpClient
    Private ReadOnly m_Stream As NetworkStream
    Private ReadOnly m_Pg As NpgsqlConnection
    Private m_Reply As BinaryWriter

    Public Sub New(ByVal client As TcpClient, ByVal sPgConnectionString As String)
        m_Client = client
        m_Stream = client.GetStream()
        m_Pg = New NpgsqlConnection(sPgConnectionString)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim abMessage As Byte() = Nothing
                Dim bType As Byte = ReadMessage(abMessage)
                m_Reply = New BinaryWriter(New MemoryStream)
                Try
                    Select Case bType
                        Case &H12 : PreLogin()
                        Case &H10 : Login()
                        Case &H1 : SqlBatch(abMessage)
                        Case &H3 : Rpc(abMessage)
                        Case Else : Throw New NotSupportedException("The SQL Server stand-in does not know the TDS message " & bType & ".")
                    End Select
                Catch ex As Exception
                    WriteError(ex.Message)
                    Done(&HFD, DONE_ERROR, 0)
                End Try
                SendReply()
            Loop
        Catch ex As IOException
            ' The client closed the connection.
        Finally
            m_Pg.Dispose()
            m_Client.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the packets of one message, up to the one marked end of message.
    ''' </summary>
    Private Function ReadMessage(ByRef abMessage As Byte()) As Byte
        Dim msMessage As New MemoryStream
        Dim abHeader(7) As Byte
        Do
            m_Stream.ReadExactly(abHeader)
            Dim abData(abHeader(2) * 256 + abHeader(3) - 9) As Byte
            m_Stream.ReadExactly(abData)
            msMessage.Write(abData)
        Loop Until (abHeader(1) And 1) = 1
        abMessage = msMessage.ToArray()
        Return abHeader(0)
    End Function

    ''' <summary>
    ''' Sends the reply built in m_Reply as tabular result packets.
    ''' </summary>
    Private Sub SendReply()
        Dim abReply As Byte() = CType(m_Reply.BaseStream, MemoryStream).ToArray()
        Dim iOffset As Integer = 0
        Dim bPacket As Byte = 1
        Do
            Dim iData As Integer = Math.Min(PacketSize - 8, abReply.Length - iOffset)
            Dim iLength As Integer = iData + 8
            m_Stream.Write({&H4, CByte(If(iOffset + iData = abReply.Length, 1, 0)), CByte(iLength >> 8), CByte(iLength And &HFF), 0, 0, bPacket, 0})
            m_Stream.Write(abReply, iOffset, iData)
            iOffset += iData
            bPacket = CByte((bPacket + 1) And &HFF)
        Loop Until iOffset = abReply.Length
    End Sub

    Private Sub PreLogin()
        ' Option headers (token, offset, length) for VERSION, ENCRYPTION (not supported), INSTOPT
        ' and MARS, the terminator, then their data.
        m_Reply.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                                  15, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    Private Sub Login()
        m_Pg.Open()
        Dim wAck As BinaryWriter = TokenBody()
        wAck.Write(CByte(1))
        wAck.Write(New Byte() {&H74, 0, 0, 4})
        BVarchar(wAck, "SQL Server stand-in")
        wAck.Write(New Byte() {15, 0, 7, &HD0})
        Token(&HAD, wAck)
        EnvChange(1, BVarcharBytes(m_Pg.Database))
        EnvChange(7, New Byte() {5}.Concat(TdsType.DefaultCollation).ToArray())
        EnvChange(4, BVarcharBytes(PacketSize.ToString()))
        Done(&HFD, 0, 0)
    End Sub

    Private Sub SqlBatch(ByVal abMessage As Byte())
        Dim iHeaders As Integer = BitConverter.ToInt32(abMessage, 0)
        Dim npgCommand As New NpgsqlCommand(Encoding.Unicode.GetString(abMessage, iHeaders, abMessage.Length - iHeaders), m_Pg)
        Done(&HFD, DONE_COUNT, Execute(npgCommand, &HFD))
    End Sub

    ''' <summary>
    ''' sp_executesql runs its statement with the parameters that follow the statement and its
    ''' parameter list. Any other procedure is the PostgreSQL function of the same name, called
    ''' with the input parameters by name.
    ''' </summary>
    Private Sub Rpc(ByVal abMessage As Byte())
        Dim r As New BinaryReader(New MemoryStream(abMessage))
        r.ReadBytes(r.ReadInt32() - 4)
        Dim iNameLength As Integer = r.ReadUInt16()
        Dim sProcedure As String
        If iNameLength = &HFFFF Then
            sProcedure = If(r.ReadUInt16() = 10, "sp_executesql", "")
        Else
            sProcedure = Encoding.Unicode.GetString(r.ReadBytes(iNameLength * 2))
        End If
        r.ReadUInt16()
        Dim parameters As New List(Of RpcParameter)
        While r.BaseStream.Position < r.BaseStream.Length
            Dim parameter As New RpcParameter
            parameter.Name = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            parameter.IsOutput = (r.ReadByte() And 1) = 1
            parameter.Type = TdsType.Read(r)
            parameter.Value = parameter.Type.ReadValue(r)
            parameters.Add(parameter)
        End While

        Dim npgCommand As New NpgsqlCommand With {.Connection = m_Pg}
        Dim iRows As Integer
        Try
            If sProcedure = "sp_executesql" Then
                npgCommand.CommandText = CStr(parameters(0).Value)
                npgCommand.Parameters.AddRange(parameters.Skip(2).Select(Function(p) p.ToNpgsql()).ToArray())
                iRows = Execute(npgCommand, &HFF)
            Else
                Dim inputs As RpcParameter() = parameters.Where(Function(p) Not p.IsOutput).ToArray()
                npgCommand.CommandText = "select * from " & sProcedure.Replace("[", "").Replace("]", "") & "(" &
                    String.Join(", ", inputs.Select(Function(p) p.Name.TrimStart("@"c) & " => " & p.Name)) & ")"
                npgCommand.Parameters.AddRange(inputs.Select(Function(p) p.ToNpgsql()).ToArray())
                iRows = CallProcedure(npgCommand, parameters)
            End If
        Catch ex As Exception
            WriteError(ex.Message)
            iRows = -1
        End Try

        m_Reply.Write(CByte(&H79))
        m_Reply.Write(0)
        For Each parameter As RpcParameter In parameters.Where(Function(p) p.IsOutput)
            m_Reply.Write(CByte(&HAC))
            m_Reply.Write(CUShort(parameters.IndexOf(parameter)))
            BVarchar(m_Reply, parameter.Name)
            m_Reply.Write(CByte(1))
            m_Reply.Write(0)
            m_Reply.Write(CUShort(0))
            parameter.Type.Write(m_Reply)
            parameter.Type.WriteValue(m_Reply, parameter.Value)
        Next
        Done(&HFE, If(iRows < 0, DONE_ERROR, DONE_COUNT), Math.Max(iRows, 0))
    End Sub

    ''' <summary>
    ''' Calls the function of a stored procedure, in a transaction of its own. Of the one row it
    ''' returns, the columns named like output parameters give their values, and each refcursor
    ''' column a result set. An output parameter that it does not set keeps the value sent.
    ''' Returns the rows of the last result set.
    ''' </summary>
    Private Function CallProcedure(ByVal npgCommand As NpgsqlCommand, ByVal parameters As List(Of RpcParameter)) As Integer
        Using npgTransaction As NpgsqlTransaction = m_Pg.BeginTransaction()
            Dim cursors As New List(Of String)
            Using npgReader As NpgsqlDataReader = npgCommand.ExecuteReader()
                npgReader.Read()
                For i As Integer = 0 To npgReader.FieldCount - 1
                    Dim sColumn As String = npgReader.GetName(i)
                    If npgReader.GetDataTypeName(i) = "refcursor" Then
                        cursors.Add(npgReader.GetString(i))
                    Else
                        For Each parameter As RpcParameter In parameters.Where(Function(p) p.IsOutput AndAlso p.Name.TrimStart("@"c).ToLower() = sColumn)
                            parameter.Value = npgReader.GetValue(i)
                        Next
                    End If
                Next
            End Using
            Dim iRows As Integer = 0
            For Each sCursor As String In cursors
                iRows = Execute(New NpgsqlCommand("fetch all from """ & sCursor & """", m_Pg), &HFF)
            Next
            npgTransaction.Commit()
            Return iRows
        End Using
    End Function

    ''' <summary>
    ''' Runs the command on PostgreSQL and writes each result set, closed by a bDoneToken. Returns
    ''' the rows affected.
    ''' </summary>
    Private Function Execute(ByVal npgCommand As NpgsqlCommand, ByVal bDoneToken As Byte) As Integer
        Using npgReader As NpgsqlDataReader = npgCommand.ExecuteReader()
            Do
                If npgReader.FieldCount = 0 Then Continue Do
                Dim types As TdsType() = Enumerable.Range(0, npgReader.FieldCount).Select(Function(i) TdsType.ForColumn(npgReader.GetFieldType(i))).ToArray()
                m_Reply.Write(CByte(&H81))
                m_Reply.Write(CUShort(types.Length))
                For i As Integer = 0 To types.Length - 1
                    m_Reply.Write(0)
                    m_Reply.Write(CUShort(1))
                    types(i).Write(m_Reply)
                    BVarchar(m_Reply, npgReader.GetName(i))
                Next
                Dim iCount As Integer = 0
                While npgReader.Read()
                    m_Reply.Write(CByte(&HD1))
                    For i As Integer = 0 To types.Length - 1
                        types(i).WriteValue(m_Reply, npgReader.GetValue(i))
                    Next
                    iCount += 1
                End While
                Done(bDoneToken, DONE_MORE Or DONE_COUNT, iCount)
            Loop While npgReader.NextResult()
            npgReader.Close()
            Return Math.Max(npgReader.RecordsAffected, 0)
        End Using
    End Function

    Private Sub WriteError(ByVal sMessage As String)
        Dim wError As BinaryWriter = TokenBody()
        wError.Write(50000)
        wError.Write(CByte(1))
        wError.Write(CByte(16))
        wError.Write(CUShort(sMessage.Length))
        wError.Write(Encoding.Unicode.GetBytes(sMessage))
        BVarchar(wError, "stand-in")
        BVarchar(wError, "")
        wError.Write(1)
        Token(&HAA, wError)
    End Sub

    Private Sub EnvChange(ByVal bType As Byte, ByVal abNewValue As Byte())
        Dim wChange As BinaryWriter = TokenBody()
        wChange.Write(bType)
        wChange.Write(abNewValue)
        wChange.Write(CByte(0))
        Token(&HE3, wChange)
    End Sub

    Private Sub Done(ByVal bToken As Byte, ByVal iStatus As Integer, ByVal lRows As Long)
        m_Reply.Write(bToken)
        m_Reply.Write(CUShort(iStatus))
        m_Reply.Write(CUShort(0))
        m_Reply.Write(lRows)
    End Sub

    Private Shared Function TokenBody() As BinaryWriter
        Return New BinaryWriter(New MemoryStream)
    End Function

    ''' <summary>
    ''' Writes a token whose body follows its two-byte length.
    ''' </summary>
    Private Sub Token(ByVal bToken As Byte, ByVal wBody As BinaryWriter)
        Dim abBody As Byte() = CType(wBody.BaseStream, MemoryStream).ToArray()
        m_Reply.Write(bToken)
        m_Reply.Write(CUShort(abBody.Length))
        m_Reply.Write(abBody)
    End Sub

    Private Shared Function BVarcharBytes(ByVal sText As String) As Byte()
        Return New Byte() {CByte(sText.Length)}.Concat(Encoding.Unicode.GetBytes(sText)).ToArray()
    End Function

    Private Shared Sub BVarchar(ByVal w As BinaryWriter, ByVal sText As String)
        w.Write(BVarcharBytes(sText))
    End Sub
End Class
