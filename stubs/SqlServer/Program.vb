' Stand-in for SQL Server: just enough TDS for SqlClient on 127.0.0.1:1433. Each RPC runs as a
' stored procedure on MariaDB, whose connection string is the argument.
Imports System.Data
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports MySqlConnector

''' <summary>
''' Listens on loopback port 1433 and runs each TDS RPC as a MariaDB stored procedure, returning its
''' result sets and output parameters. Unlike SQL Server, it accepts any login without checking
''' credentials and sends every column and output value as NVARCHAR(4000) text rather than as its
''' own type.
''' </summary>
Module Program
    ' User type, flags, NVARCHAR(4000) and its collation.
    ReadOnly NVarChar As Byte() = {0, 0, 0, 0, 1, 0, &HE7, &H40, &H1F, 9, 4, &HD0, 0, &H34}

    Sub Main(args As String())
        Dim listener As New TcpListener(IPAddress.Loopback, 1433)
        listener.Start()
        Do
            Dim client = listener.AcceptTcpClient()
            Task.Run(Sub() Serve(client, args(0)))
        Loop
    End Sub

    Sub Serve(client As TcpClient, connectionString As String)
        Using s = client.GetStream(), db As New MySqlConnection(connectionString)
            db.Open()
            Do
                Dim header(7) As Byte, message As New MemoryStream, answer As New MemoryStream, w As New BinaryWriter(answer)
                Do
                    s.ReadExactly(header, 0, 8)
                    Dim data(header(2) * 256 + header(3) - 9) As Byte
                    s.ReadExactly(data, 0, data.Length)
                    message.Write(data, 0, data.Length)
                Loop Until header(1) And 1
                message.Position = 0
                Select Case header(0)
                    Case &H12 ' PRELOGIN: VERSION, ENCRYPTION not supported
                        w.Write(New Byte() {0, 0, 11, 0, 6, 1, 0, 17, 0, 1, &HFF, 16, 0, 0, 0, 0, 0, 2})
                    Case &H10 ' LOGIN7: ENVCHANGE collation, LOGINACK, DONE
                        w.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0, &HAD, 12, 0, 1, &H74, 0, 0, 4, 1, 83, 0, 0, 0, 0, 0})
                        Done(w, &HFD, 0, 0)
                    Case 3
                        CallProcedure(New BinaryReader(message), db, w)
                End Select
                Dim length = answer.Length + 8
                s.Write(New Byte() {4, 1, CByte(length >> 8), CByte(length And 255), 0, 0, 1, 0}, 0, 8)
                answer.WriteTo(s)
            Loop
        End Using
    End Sub

    Sub CallProcedure(r As BinaryReader, db As MySqlConnection, w As BinaryWriter)
        r.ReadBytes(r.ReadInt32() - 4)
        Dim cmd As New MySqlCommand(Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadUInt16())), db) With {.CommandType = CommandType.StoredProcedure}
        r.ReadUInt16()
        While r.BaseStream.Position < r.BaseStream.Length
            Dim name = Encoding.Unicode.GetString(r.ReadBytes(2 * r.ReadByte())), output = r.ReadByte() And 1, type = r.ReadByte()
            r.ReadBytes(7)
            Dim length = r.ReadUInt16(), value As Object = DBNull.Value
            If length <> &HFFFF Then value = If(type = &HE7, Encoding.Unicode, Encoding.Latin1).GetString(r.ReadBytes(length))
            cmd.Parameters.AddWithValue(name.Substring(1), value).Direction = If(output, ParameterDirection.Output, ParameterDirection.Input)
        End While
        Using reader = cmd.ExecuteReader()
            Do
                w.Write(CByte(&H81)) : w.Write(CShort(reader.FieldCount))
                For i = 0 To reader.FieldCount - 1
                    w.Write(NVarChar) : WriteText(w, reader.GetName(i))
                Next
                Dim rows = 0L
                While reader.Read()
                    w.Write(CByte(&HD1))
                    For i = 0 To reader.FieldCount - 1
                        WriteValue(w, reader(i))
                    Next
                    rows += 1
                End While
                Done(w, &HFF, &H10, rows)
            Loop While reader.NextResult()
        End Using
        For Each p As MySqlParameter In cmd.Parameters
            If p.Direction = ParameterDirection.Input Then Continue For
            w.Write(CByte(&HAC)) : w.Write(CShort(cmd.Parameters.IndexOf(p))) : WriteText(w, "@" & p.ParameterName)
            w.Write(CByte(1)) : w.Write(NVarChar) : WriteValue(w, p.Value)
        Next
        Done(w, &HFE, 0, 0)
    End Sub

    Sub WriteText(w As BinaryWriter, text As String)
        w.Write(CByte(text.Length)) : w.Write(Encoding.Unicode.GetBytes(text))
    End Sub

    Sub WriteValue(w As BinaryWriter, value As Object)
        If IsDBNull(value) Then w.Write(&HFFFFUS) : Return
        Dim bytes = Encoding.Unicode.GetBytes(value.ToString())
        w.Write(CUShort(bytes.Length)) : w.Write(bytes)
    End Sub

    Sub Done(w As BinaryWriter, token As Byte, status As Short, rows As Long)
        w.Write(token) : w.Write(status) : w.Write(0S) : w.Write(rows)
    End Sub
End Module
