' A stand-in for SQL Server, for the Stored Procedure Generator only. No SQL Server can be had
' here, so this speaks as much TDS as Mono's SqlClient needs: pre-login without encryption, a SQL
' login checked against the scripts' logins, and SQL batches answered from the catalog.
'
' Start: mono SqlServer.exe [--port N] script.sql ...   (port 1433 unless --port says otherwise)
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module Program
    Sub Main(ByVal args As String())
        Dim port = 1433
        Dim catalog As New Catalog()
        Dim i = 0
        While i < args.Length
            If args(i) = "--port" Then
                port = CInt(args(i + 1))
                i += 1
            Else
                catalog.Load(args(i))
            End If
            i += 1
        End While
        Dim server As New TdsServer(catalog, port)
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1," & server.Port)
        Thread.Sleep(Timeout.Infinite)
    End Sub
End Module

Public Class TdsServer
    Private ReadOnly catalog As Catalog
    Private ReadOnly listener As TcpListener

    ''' <summary>Listens on loopback at once; port 0 takes a free one.</summary>
    Sub New(ByVal catalog As Catalog, ByVal port As Integer)
        Me.catalog = catalog
        listener = New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Call New Thread(AddressOf AcceptLoop) With {.IsBackground = True}.Start()
    End Sub

    ReadOnly Property Port As Integer
        Get
            Return CType(listener.LocalEndpoint, IPEndPoint).Port
        End Get
    End Property

    Private Sub AcceptLoop()
        Do
            Dim client = listener.AcceptTcpClient()
            Call New Thread(Sub() Serve(client)) With {.IsBackground = True}.Start()
        Loop
    End Sub

    Private Sub Serve(ByVal client As TcpClient)
        Using client
            Dim stream = client.GetStream()
            Dim database As Database = Nothing
            Try
                Do
                    Dim type As Byte
                    Dim data = ReadMessage(stream, type)
                    Dim reply As New MemoryStream()
                    Dim w As New BinaryWriter(reply, Encoding.Unicode)
                    Select Case type
                        Case &H12
                            ' Pre-login: VERSION, ENCRYPTION = not supported, INSTOPT, THREADID, MARS.
                            w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                                15, 0, 7, &HD0, 0, 0, 2, 0, 0})
                        Case &H10
                            database = Login(data, w)
                        Case &H1
                            If database Is Nothing Then Throw New IOException("a batch before the login")
                            Batch(data, database, w)
                        Case Else
                            ErrorDone(w, 102, 16, "The SQL Server stand-in does not answer message type " & type & ".")
                    End Select
                    Send(stream, reply.ToArray())
                    If type = &H10 AndAlso database Is Nothing Then Exit Do
                Loop
            Catch ex As IOException
                ' The client went away.
            End Try
        End Using
    End Sub

    Private Function Login(ByVal data As Byte(), ByVal w As BinaryWriter) As Database
        Dim user = Text(data, 40)
        ' The password's bytes come XORed with A5 and their nibbles swapped.
        Dim password = Encoding.Unicode.GetString(Bytes(data, 44).Select(Function(b) CByte(((b Xor &HA5) << 4 Or (b Xor &HA5) >> 4) And 255)).ToArray())
        Dim name = Text(data, 68)
        If name = "" Then name = "master"
        Dim known As String = Nothing
        If Not catalog.Logins.TryGetValue(user, known) OrElse known <> password Then
            ErrorDone(w, 18456, 14, "Login failed for user '" & user & "'.")
            Return Nothing
        End If
        Dim database = catalog.FindDatabase(name)
        If database Is Nothing Then
            ErrorDone(w, 4060, 11, "Cannot open database """ & name & """ requested by the login. The login failed.")
            Return Nothing
        End If
        ' ENVCHANGE: the database is now this one.
        w.Write(CByte(&HE3))
        w.Write(CUShort(3 + 2 * (database.Name.Length + 6)))
        w.Write(CByte(1))
        ShortText(w, database.Name)
        ShortText(w, "master")
        ' LOGINACK: TDS 7.4, then the program's name and version.
        Const Program As String = "SQL Server stand-in"
        w.Write(CByte(&HAD))
        w.Write(CUShort(10 + 2 * Program.Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4})
        ShortText(w, Program)
        w.Write(New Byte() {15, 0, 7, &HD0})
        Done(w, 0, 0)
        Return database
    End Function

    Private Sub Batch(ByVal data As Byte(), ByVal database As Database, ByVal w As BinaryWriter)
        ' ALL_HEADERS comes first; its first 4 bytes give its length.
        Dim headers = BitConverter.ToInt32(data, 0)
        Dim sql = Encoding.Unicode.GetString(data, headers, data.Length - headers)
        Dim result As Result
        Try
            result = catalog.Answer(sql, database)
        Catch ex As QueryException
            ErrorDone(w, ex.Number, 16, ex.Message)
            Return
        End Try
        ' COLMETADATA: nullable NVARCHAR(4000) or INTN(4) columns.
        w.Write(CByte(&H81))
        w.Write(CUShort(result.Names.Count))
        For c = 0 To result.Names.Count - 1
            w.Write(0UI)
            w.Write(CUShort(1))
            If result.IsText(c) Then
                w.Write(New Byte() {&HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34})
            Else
                w.Write(New Byte() {&H26, 4})
            End If
            ShortText(w, result.Names(c))
        Next
        For Each row In result.Rows
            w.Write(CByte(&HD1))
            For c = 0 To row.Length - 1
                If result.IsText(c) Then
                    Dim value = CStr(row(c))
                    w.Write(If(value Is Nothing, UShort.MaxValue, CUShort(2 * value.Length)))
                    If value IsNot Nothing Then w.Write(value.ToCharArray())
                ElseIf row(c) Is Nothing Then
                    w.Write(CByte(0))
                Else
                    w.Write(CByte(4))
                    w.Write(CInt(row(c)))
                End If
            Next
        Next
        Done(w, &H10, result.Rows.Count)
    End Sub

    ''' <summary>ERROR, then DONE with its error bit.</summary>
    Private Shared Sub ErrorDone(ByVal w As BinaryWriter, ByVal number As Integer, ByVal severity As Byte, ByVal message As String)
        Const Server As String = "localhost"
        w.Write(CByte(&HAA))
        w.Write(CUShort(2 * message.Length + 2 * Server.Length + 14))
        w.Write(number)
        w.Write(CByte(1))
        w.Write(severity)
        w.Write(CUShort(message.Length))
        w.Write(message.ToCharArray())
        ShortText(w, Server)
        ShortText(w, "")
        w.Write(0)
        Done(w, 2, 0)
    End Sub

    Private Shared Sub Done(ByVal w As BinaryWriter, ByVal status As UShort, ByVal count As Long)
        w.Write(CByte(&HFD))
        w.Write(status)
        w.Write(CUShort(0))
        w.Write(count)
    End Sub

    ''' <summary>B_VARCHAR: a one-byte character count, then UTF-16.</summary>
    Private Shared Sub ShortText(ByVal w As BinaryWriter, ByVal value As String)
        w.Write(CByte(value.Length))
        w.Write(value.ToCharArray())
    End Sub

    ''' <summary>A login string, found by its offset and character count at the given place.</summary>
    Private Shared Function Text(ByVal data As Byte(), ByVal at As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(data, at))
    End Function

    Private Shared Function Bytes(ByVal data As Byte(), ByVal at As Integer) As Byte()
        Return data.Skip(BitConverter.ToUInt16(data, at)).Take(2 * BitConverter.ToUInt16(data, at + 2)).ToArray()
    End Function

    ''' <summary>One message from the client: its packets' data joined; the type comes back in type.</summary>
    Private Shared Function ReadMessage(ByVal stream As Stream, ByRef type As Byte) As Byte()
        Dim data As New MemoryStream()
        Do
            Dim header = ReadExactly(stream, 8)
            type = header(0)
            Dim length = header(2) * 256 + header(3) - 8
            data.Write(ReadExactly(stream, length), 0, length)
            If (header(1) And 1) = 1 Then Return data.ToArray()
        Loop
    End Function

    Private Shared Function ReadExactly(ByVal stream As Stream, ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim done = 0
        While done < count
            Dim n = stream.Read(buffer, done, count - done)
            If n = 0 Then Throw New EndOfStreamException()
            done += n
        End While
        Return buffer
    End Function

    ''' <summary>Sends a reply in packets of at most 4096 bytes; the last has status 1.</summary>
    Private Shared Sub Send(ByVal stream As Stream, ByVal data As Byte())
        Dim offset = 0
        Dim id = 1
        Do
            Dim size = Math.Min(4088, data.Length - offset)
            Dim last = If(offset + size = data.Length, 1, 0)
            stream.Write(New Byte() {4, CByte(last), CByte((size + 8) >> 8), CByte((size + 8) And 255), 0, 0, CByte(id And 255), 0}, 0, 8)
            stream.Write(data, offset, size)
            offset += size
            id += 1
        Loop Until offset = data.Length
    End Sub
End Class
