' Stand-in for SQL Server, where none is to be had: a console program, run as
'   mono SqlServer.exe PORT DATABASE.sqlite
' It listens on 127.0.0.1 at PORT and speaks enough TDS 7.4 for SqlClient: PRELOGIN (encryption
' not supported), LOGIN7 (any login is taken), SQL batches and sp_executesql calls. Each
' statement runs unchanged on the SQLite file through Mono.Data.Sqlite and is answered with DONE
' and its row count; a statement that fails comes back as an ERROR token. No result sets.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Mono.Data.Sqlite

Module SqlServer

    Private csDatabaseFile As String
    ' SQL_Latin1_General_CP1_CI_AS: SqlClient sends VarChar values in its code page, 1252.
    Private ReadOnly cbCollation() As Byte = {&H9, &H4, &HD0, &H0, &H34}
    Private ReadOnly coAnsi As Encoding = Encoding.GetEncoding(1252)

    Sub Main(ByVal _sArgs() As String)
        Dim loListener As New TcpListener(IPAddress.Loopback, CInt(_sArgs(0)))

        csDatabaseFile = _sArgs(1)
        loListener.Start()
        Console.WriteLine("Listening on 127.0.0.1," & _sArgs(0) & " for " & csDatabaseFile)

        Do
            Dim loClient As TcpClient = loListener.AcceptTcpClient()
            Dim loThread As New Thread(Sub() Serve(loClient))
            loThread.IsBackground = True
            loThread.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal _oClient As TcpClient)
        Dim loBuilder As New SqliteConnectionStringBuilder
        Dim lbType As Byte

        loBuilder.DataSource = csDatabaseFile
        Try
            Using loClient As TcpClient = _oClient, loDB As New SqliteConnection(loBuilder.ToString)
                Dim loStream As NetworkStream = loClient.GetStream()
                loDB.Open()

                Do
                    Dim lbMessage() As Byte = ReadMessage(loStream, lbType)
                    If lbMessage Is Nothing Then Exit Do

                    Select Case lbType
                        Case &H12
                            Send(loStream, &H4, PreLoginResponse())
                        Case &H10
                            Send(loStream, &H4, LoginResponse())
                        Case &H1
                            Dim liStart As Integer = BitConverter.ToInt32(lbMessage, 0)
                            Send(loStream, &H4, Execute(loDB, Encoding.Unicode.GetString(lbMessage, liStart, lbMessage.Length - liStart), New List(Of SqliteParameter)))
                        Case &H3
                            Send(loStream, &H4, ExecuteRpc(loDB, lbMessage))
                        Case Else
                            Send(loStream, &H4, ErrorTokens("TDS message type " & lbType & " is not served."))
                    End Select
                Loop
            End Using
        Catch ex As IOException
            ' The client went away.
        End Try
    End Sub

    ''' <summary>
    ''' Reads the packets of one message up to the one marked end of message. Nothing at the end of
    ''' the stream.
    ''' </summary>
    Private Function ReadMessage(ByVal _oStream As Stream, ByRef _bType As Byte) As Byte()
        Dim loMessage As New MemoryStream
        Dim lbHeader(7) As Byte

        Do
            If Not ReadExactly(_oStream, lbHeader) Then Return Nothing
            _bType = lbHeader(0)
            Dim lbBody((lbHeader(2) * 256 + lbHeader(3)) - 9) As Byte
            If Not ReadExactly(_oStream, lbBody) Then Return Nothing
            loMessage.Write(lbBody, 0, lbBody.Length)
        Loop Until (lbHeader(1) And 1) = 1

        Return loMessage.ToArray()
    End Function

    Private Function ReadExactly(ByVal _oStream As Stream, ByVal _bBuffer() As Byte) As Boolean
        Dim liRead As Integer = 0

        While liRead < _bBuffer.Length
            Dim liCount As Integer = _oStream.Read(_bBuffer, liRead, _bBuffer.Length - liRead)
            If liCount = 0 Then Return False
            liRead += liCount
        End While
        Return True
    End Function

    ''' <summary>
    ''' Sends a message in packets of at most 4096 bytes, the size a login starts with.
    ''' </summary>
    Private Sub Send(ByVal _oStream As Stream, ByVal _bType As Byte, ByVal _bMessage() As Byte)
        Dim liOffset As Integer = 0

        Do
            Dim liLength As Integer = Math.Min(4088, _bMessage.Length - liOffset)
            Dim lbLast As Byte = CByte(If(liOffset + liLength = _bMessage.Length, 1, 0))
            Dim lbHeader() As Byte = {_bType, lbLast, CByte((liLength + 8) \ 256), CByte((liLength + 8) Mod 256), 0, 0, 1, 0}
            _oStream.Write(lbHeader, 0, 8)
            _oStream.Write(_bMessage, liOffset, liLength)
            liOffset += liLength
        Loop While liOffset < _bMessage.Length
    End Sub

    ''' <summary>
    ''' VERSION, ENCRYPTION (2: not supported), INSTOPT, THREADID and MARS, each located by a
    ''' big-endian offset and length.
    ''' </summary>
    Private Function PreLoginResponse() As Byte()
        Dim lbOptions()() As Byte = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0, 0, 0, 0}, New Byte() {0}}
        Dim loHead As New MemoryStream
        Dim loData As New MemoryStream
        Dim liOffset As Integer = lbOptions.Length * 5 + 1

        For liIndex As Integer = 0 To lbOptions.Length - 1
            loHead.Write(New Byte() {CByte(liIndex), 0, CByte(liOffset + loData.Length), 0, CByte(lbOptions(liIndex).Length)}, 0, 5)
            loData.Write(lbOptions(liIndex), 0, lbOptions(liIndex).Length)
        Next
        loHead.WriteByte(&HFF)
        loData.WriteTo(loHead)

        Return loHead.ToArray()
    End Function

    ''' <summary>
    ''' The collation (ENVCHANGE 7) that SqlClient writes into every VarChar parameter, LOGINACK
    ''' for TDS 7.4, and DONE.
    ''' </summary>
    Private Function LoginResponse() As Byte()
        Dim loOut As New MemoryStream
        Dim loWriter As New BinaryWriter(loOut)
        Dim loBody As New MemoryStream

        loBody.WriteByte(7)
        loBody.WriteByte(CByte(cbCollation.Length))
        loBody.Write(cbCollation, 0, cbCollation.Length)
        loBody.WriteByte(0)
        WriteToken(loWriter, &HE3, loBody)

        loBody = New MemoryStream
        Dim loAck As New BinaryWriter(loBody)
        loAck.Write(New Byte() {1, &H74, 0, 0, 4})
        WriteBVarChar(loAck, "CSVImporter SQL stand-in")
        loAck.Write(New Byte() {11, 0, 0, 0})
        WriteToken(loWriter, &HAD, loBody)

        WriteDone(loWriter, 0, 0)
        Return loOut.ToArray()
    End Function

    ''' <summary>
    ''' An RPC request: ALL_HEADERS, the procedure (only sp_executesql, ProcID 10), option flags,
    ''' then the parameters: @stmt, @params (the declarations, not needed by SQLite), and the
    ''' values, each with its name, status, type info and value.
    ''' </summary>
    Private Function ExecuteRpc(ByVal _oDB As SqliteConnection, ByVal _bMessage() As Byte) As Byte()
        Dim liPos As Integer = BitConverter.ToInt32(_bMessage, 0)
        Dim loValues As New List(Of SqliteParameter)

        Try
            If BitConverter.ToUInt16(_bMessage, liPos) <> &HFFFF OrElse BitConverter.ToUInt16(_bMessage, liPos + 2) <> 10 Then
                Return ErrorTokens("Only sp_executesql is served.")
            End If
            liPos += 6

            While liPos < _bMessage.Length
                Dim lsName As String = Encoding.Unicode.GetString(_bMessage, liPos + 1, _bMessage(liPos) * 2)
                liPos += 1 + _bMessage(liPos) * 2 + 1
                loValues.Add(New SqliteParameter(lsName, ReadValue(_bMessage, liPos)))
            End While

        Catch ex As Exception
            Return ErrorTokens(ex.Message)
        End Try

        Return Execute(_oDB, CStr(loValues(0).Value), loValues.GetRange(2, loValues.Count - 2))
    End Function

    ''' <summary>
    ''' NVARCHAR in UTF-16 and VARCHAR in the collation's code page, each with a USHORT length
    ''' (&amp;HFFFF: NULL). Values sent in chunks (maximum length &amp;HFFFF) are not served.
    ''' </summary>
    Private Function ReadValue(ByVal _bMessage() As Byte, ByRef _iPos As Integer) As Object
        Dim lbType As Byte = _bMessage(_iPos)
        Dim liLength As Integer = BitConverter.ToUInt16(_bMessage, _iPos + 8)

        If (lbType <> &HE7 AndAlso lbType <> &HA7) OrElse BitConverter.ToUInt16(_bMessage, _iPos + 1) = &HFFFF Then
            Throw New NotSupportedException("TDS type " & lbType & " of this size is not served.")
        End If
        _iPos += 10
        If liLength = &HFFFF Then Return DBNull.Value

        _iPos += liLength
        Return If(lbType = &HE7, Encoding.Unicode, coAnsi).GetString(_bMessage, _iPos - liLength, liLength)
    End Function

    Private Function Execute(ByVal _oDB As SqliteConnection, ByVal _sSQL As String, ByVal _oParameters As List(Of SqliteParameter)) As Byte()
        Dim loOut As New MemoryStream

        Try
            Using loCommand As New SqliteCommand(_sSQL, _oDB)
                loCommand.Parameters.AddRange(_oParameters.ToArray())
                ' DONE_COUNT: the row count is valid.
                WriteDone(New BinaryWriter(loOut), &H10, loCommand.ExecuteNonQuery())
            End Using
        Catch ex As Exception
            Return ErrorTokens(ex.Message)
        End Try

        Return loOut.ToArray()
    End Function

    ''' <summary>
    ''' ERROR with severity 16, so that SqlClient raises SqlException, then DONE with DONE_ERROR.
    ''' </summary>
    Private Function ErrorTokens(ByVal _sMessage As String) As Byte()
        Dim loOut As New MemoryStream
        Dim loWriter As New BinaryWriter(loOut)
        Dim loBody As New MemoryStream
        Dim loError As New BinaryWriter(loBody)

        Console.WriteLine("Error: " & _sMessage)
        loError.Write(50000)
        loError.Write(New Byte() {1, 16})
        loError.Write(CUShort(_sMessage.Length))
        loError.Write(Encoding.Unicode.GetBytes(_sMessage))
        WriteBVarChar(loError, "127.0.0.1")
        WriteBVarChar(loError, String.Empty)
        loError.Write(1)
        WriteToken(loWriter, &HAA, loBody)

        WriteDone(loWriter, &H2, 0)
        Return loOut.ToArray()
    End Function

    Private Sub WriteToken(ByVal _oWriter As BinaryWriter, ByVal _bToken As Byte, ByVal _oBody As MemoryStream)
        _oWriter.Write(_bToken)
        _oWriter.Write(CUShort(_oBody.Length))
        _oWriter.Write(_oBody.ToArray())
    End Sub

    Private Sub WriteDone(ByVal _oWriter As BinaryWriter, ByVal _iStatus As UShort, ByVal _lRowCount As Long)
        _oWriter.Write(CByte(&HFD))
        _oWriter.Write(_iStatus)
        _oWriter.Write(CUShort(0))
        _oWriter.Write(_lRowCount)
    End Sub

    Private Sub WriteBVarChar(ByVal _oWriter As BinaryWriter, ByVal _sText As String)
        _oWriter.Write(CByte(_sText.Length))
        _oWriter.Write(Encoding.Unicode.GetBytes(_sText))
    End Sub

End Module
