' Stand-in for SQL Server Express, instance SQLEXPRESS: the SQL Browser answer on UDP 127.0.0.1:1434 and TDS
' on TCP 127.0.0.1:1433 (PRELOGIN without encryption, LOGIN7 taken with no sign-in check, SQL batches, RPC
' sp_executesql with nvarchar parameters). Each database is a file in the data folder, restored from a backup
' file that begins with TAPE: SqlExpress.exe <folder>
Module SqlExpress
    Const TdsPort As Integer = 1433
    Dim dataFolder As String

    Sub Main(args As String())
        dataFolder = args(0)
        Dim browser As New UdpClient(New IPEndPoint(IPAddress.Loopback, 1434))
        Dim listener As New TcpListener(IPAddress.Loopback, TdsPort)
        listener.Start()
        Call New Threading.Thread(Sub() AnswerBrowser(browser)).Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Threading.Thread(Sub() Serve(client)).Start()
        Loop
    End Sub

    Sub AnswerBrowser(browser As UdpClient)
        Do
            Dim sender As IPEndPoint = Nothing
            Dim request = browser.Receive(sender)
            If request(0) <> 4 OrElse Encoding.ASCII.GetString(request, 1, request.Length - 1).TrimEnd(ChrW(0)).ToUpper() <> "SQLEXPRESS" Then Continue Do
            Dim text = Encoding.ASCII.GetBytes("ServerName;" & Environment.MachineName & ";InstanceName;SQLEXPRESS;IsClustered;No;Version;15.0.2000.5;tcp;" & TdsPort & ";;")
            Dim answer = New Byte() {5, CByte(text.Length And 255), CByte(text.Length >> 8)}.Concat(text).ToArray()
            browser.Send(answer, answer.Length, sender)
        Loop
    End Sub

    Sub Serve(client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim reader As New BinaryReader(stream)
            Do
                Dim type As Byte
                Dim message = ReadMessage(reader, type)
                If message Is Nothing Then Return
                Dim reply As New BinaryWriter(New MemoryStream())
                Try
                    Select Case type
                        Case &H12 ' PRELOGIN: version 15.0.2000, encryption not supported
                            reply.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 15, 0, 7, &HD0, 0, 0, 2})
                        Case &H10 ' LOGIN7: the collation (Latin1_General_CI_AS) that parameters are sent in, LOGINACK for TDS 7.4
                            Token(reply, &HE3, New Byte() {7, 5, 9, 4, &HD0, 0, &H34, 0})
                            Token(reply, &HAD, New Byte() {1, &H74, 0, 0, 4}.Concat(BVarChar("Microsoft SQL Server")).Concat(New Byte() {15, 0, 7, &HD0}).ToArray())
                            Done(reply, 0)
                        Case 1 ' SQL batch: ALL_HEADERS, then the text
                            Dim skip = BitConverter.ToInt32(message, 0)
                            Execute(reply, Encoding.Unicode.GetString(message, skip, message.Length - skip), Nothing)
                        Case 3 ' RPC
                            Rpc(reply, message)
                    End Select
                Catch ex As Exception
                    Fail(reply, 50000, 16, ex.Message)
                End Try
                Dim tokens = CType(reply.BaseStream, MemoryStream).ToArray()
                Dim length = tokens.Length + 8
                stream.Write(New Byte() {4, 1, CByte(length >> 8), CByte(length And 255), 0, 0, 1, 0}.Concat(tokens).ToArray(), 0, length)
            Loop
        End Using
    End Sub

    ' The packets of one message, joined without their headers; Nothing when the client has gone.
    Function ReadMessage(reader As BinaryReader, ByRef type As Byte) As Byte()
        Dim message As New MemoryStream()
        Dim header As Byte()
        Do
            header = reader.ReadBytes(8)
            If header.Length < 8 Then Return Nothing
            type = header(0)
            Dim body = reader.ReadBytes(header(2) * 256 + header(3) - 8)
            message.Write(body, 0, body.Length)
        Loop Until (header(1) And 1) = 1
        Return message.ToArray()
    End Function

    ' sp_executesql (procedure id 10): the statement, the declaration of its parameters, then their values.
    Sub Rpc(reply As BinaryWriter, message As Byte())
        Dim r As New BinaryReader(New MemoryStream(message))
        r.BaseStream.Position = r.ReadInt32()
        If r.ReadUInt16() <> &HFFFF OrElse r.ReadUInt16() <> 10 Then Throw New Exception("Only sp_executesql is supported.")
        r.ReadUInt16()

        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim statement As String = Nothing
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = ReadText(r, r.ReadByte())
            r.ReadByte()
            If r.ReadByte() <> &HE7 Then Throw New Exception("Only nvarchar parameters are supported.")
            r.ReadBytes(7)
            Dim value = ReadText(r, r.ReadUInt16() \ 2)
            If statement Is Nothing Then statement = value Else values(name) = value
        End While
        Execute(reply, statement, values)
    End Sub

    Sub Execute(reply As BinaryWriter, sql As String, values As Dictionary(Of String, String))
        Dim drop = Regex.Match(sql, "^\s*DROP\s+DATABASE\s+\[?(\w+)\]?\s*;?\s*$", RegexOptions.IgnoreCase)
        Dim restore = Regex.Match(sql, "^\s*RESTORE\s+(?:DATABASE\s+\[?(\w+)\]?|VERIFYONLY)\s+FROM\s+DISK\s*=\s*(?:N?'((?:[^']|'')*)'|(@\w+))\s*;?\s*$", RegexOptions.IgnoreCase)
        If drop.Success Then
            Dim database = Path.Combine(dataFolder, drop.Groups(1).Value)
            If Not File.Exists(database) Then
                Fail(reply, 3701, 11, "Cannot drop the database '" & drop.Groups(1).Value & "', because it does not exist or you do not have permission.")
                Return
            End If
            ' Unlike a real SQL Server, which refuses to drop a database that is in use, this one
            ' deletes the file named after the database whatever holds it.
            File.Delete(database)
        ElseIf restore.Success Then
            Dim disk = restore.Groups(2).Value.Replace("''", "'")
            If restore.Groups(3).Success AndAlso (values Is Nothing OrElse Not values.TryGetValue(restore.Groups(3).Value, disk)) Then
                Throw New Exception("Must declare the scalar variable """ & restore.Groups(3).Value & """.")
            End If
            Dim backup As Byte()
            Try
                backup = File.ReadAllBytes(disk)
            Catch ex As Exception
                Fail(reply, 3201, 16, "Cannot open backup device '" & disk & "'. Operating system error: " & ex.Message)
                Return
            End Try
            ' A backup is a tape format media: it begins with the TAPE block.
            If backup.Length < 4 OrElse Encoding.ASCII.GetString(backup, 0, 4) <> "TAPE" Then
                Fail(reply, 3241, 16, "The media family on device '" & disk & "' is incorrectly formed. SQL Server cannot process this media family.")
                Return
            End If
            ' The backup bytes become the database file unchanged. A real RESTORE rebuilds data
            ' and log files from the backup sets, and a real VERIFYONLY reads the whole media,
            ' where this one checks only the first four bytes.
            If restore.Groups(1).Success Then File.WriteAllBytes(Path.Combine(dataFolder, restore.Groups(1).Value), backup)
        Else
            Throw New Exception("This server knows only DROP DATABASE, RESTORE DATABASE ... FROM DISK and RESTORE VERIFYONLY FROM DISK.")
        End If
        Done(reply, 0)
    End Sub

    ' ERROR token, then DONE with its error bit.
    Sub Fail(reply As BinaryWriter, number As Integer, severity As Byte, text As String)
        Dim body As New BinaryWriter(New MemoryStream())
        body.Write(number)
        body.Write(New Byte() {1, severity})
        body.Write(CUShort(text.Length))
        body.Write(Encoding.Unicode.GetBytes(text))
        body.Write(BVarChar(Environment.MachineName & "\SQLEXPRESS"))
        body.Write(BVarChar(""))
        body.Write(1)
        Token(reply, &HAA, CType(body.BaseStream, MemoryStream).ToArray())
        Done(reply, 2)
    End Sub

    Sub Token(reply As BinaryWriter, type As Byte, body As Byte())
        reply.Write(type)
        reply.Write(CUShort(body.Length))
        reply.Write(body)
    End Sub

    Sub Done(reply As BinaryWriter, status As UShort)
        reply.Write(CByte(&HFD))
        reply.Write(status)
        reply.Write(CUShort(0))
        reply.Write(0UL)
    End Sub

    Function BVarChar(text As String) As Byte()
        Return New Byte() {CByte(text.Length)}.Concat(Encoding.Unicode.GetBytes(text)).ToArray()
    End Function

    Function ReadText(r As BinaryReader, characters As Integer) As String
        Return Encoding.Unicode.GetString(r.ReadBytes(characters * 2))
    End Function
End Module
