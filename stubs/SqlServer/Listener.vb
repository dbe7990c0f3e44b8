' Stand-in for a SQL Server 2000 on the network: a TDS listener on 127.0.0.1 (port on the command
' line, 1433 by default) for System.Data.SqlClient. It answers pre-login (no encryption), a SQL
' login checked against the server file whose name matches the data source the client names, and
' the stored-procedure calls (RPC) that the archive utility makes. It cannot run T-SQL: it carries
' the behaviour of instArchUtil.sql's procedures itself (see AdminProcedures.vb).
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Namespace SqlServerStandIn

    Module Listener

        Sub Main(ByVal args As String())
            Dim iPort As Integer = If(args.Length > 0, CInt(args(0)), 1433)
            Dim oListener As New TcpListener(IPAddress.Loopback, iPort)
            oListener.Start()
            Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:" & iPort & ", server files in " & ServerFile.Folder)
            Do
                Dim oClient As TcpClient = oListener.AcceptTcpClient()
                Dim oThread As New Threading.Thread(Sub() Serve(oClient))
                oThread.IsBackground = True
                oThread.Start()
            Loop
        End Sub

        Private Sub Serve(ByVal oClient As TcpClient)
            Try
                Using oClient
                    Dim oSession As New TdsSession(oClient.GetStream())
                    oSession.Run()
                End Using
            Catch ex As IOException
            End Try
        End Sub

    End Module

    ' One client connection: TDS messages in, token streams out.
    Friend Class TdsSession
        Private Const PacketSize As Integer = 4096
        Private ReadOnly mStream As Stream
        Private msServer As String
        Private msDatabase As String

        Friend Sub New(ByVal oStream As Stream)
            mStream = oStream
        End Sub

        Friend Sub Run()
            Do
                Dim iType As Integer
                Dim abMessage As Byte() = ReadMessage(iType)
                If abMessage Is Nothing Then Exit Do
                Dim oOut As New TokenWriter()
                Select Case iType
                    Case &H12 : SendPreLogin() : Continue Do
                    Case &H10 : If Not Login(abMessage, oOut) Then Send(oOut) : Exit Do
                    Case &H3 : Rpc(abMessage, oOut)
                    Case &H6 : oOut.Done(&HFD, &H20, 0)
                    Case Else
                        oOut.ErrorToken(102, 15, "Incorrect syntax: the stand-in server answers stored procedure calls only.", msServer)
                        oOut.Done(&HFD, &H2, 0)
                End Select
                Send(oOut)
            Loop
        End Sub

        ' A whole message, from its packets up to the one marked end of message.
        Private Function ReadMessage(ByRef iType As Integer) As Byte()
            Dim oMessage As New MemoryStream()
            Dim abHeader(7) As Byte
            Do
                If Not ReadFully(abHeader) Then Return Nothing
                iType = abHeader(0)
                Dim abBody(((CInt(abHeader(2)) << 8) Or abHeader(3)) - 9) As Byte
                If Not ReadFully(abBody) Then Return Nothing
                oMessage.Write(abBody, 0, abBody.Length)
                If (abHeader(1) And 1) = 1 Then Return oMessage.ToArray()
            Loop
        End Function

        Private Function ReadFully(ByVal abBuffer As Byte()) As Boolean
            Dim iRead As Integer = 0
            While iRead < abBuffer.Length
                Dim n As Integer = mStream.Read(abBuffer, iRead, abBuffer.Length - iRead)
                If n = 0 Then Return False
                iRead += n
            End While
            Return True
        End Function

        Private Sub SendPacket(ByVal iType As Integer, ByVal abData As Byte())
            Dim iOffset As Integer = 0
            Dim iPacket As Integer = 1
            Do
                Dim iCount As Integer = Math.Min(PacketSize - 8, abData.Length - iOffset)
                Dim bLast As Boolean = iOffset + iCount >= abData.Length
                Dim iLength As Integer = iCount + 8
                Dim abHeader As Byte() = {CByte(iType), CByte(If(bLast, 1, 0)), CByte(iLength >> 8), CByte(iLength And &HFF), 0, 0, CByte(iPacket And &HFF), 0}
                mStream.Write(abHeader, 0, 8)
                mStream.Write(abData, iOffset, iCount)
                iOffset += iCount
                iPacket += 1
                If bLast Then Exit Do
            Loop
            mStream.Flush()
        End Sub

        Private Sub Send(ByVal oOut As TokenWriter)
            SendPacket(4, oOut.ToArray())
        End Sub

        ' VERSION 8.0, ENCRYPTION not supported, INSTOPT 0, MARS off.
        Private Sub SendPreLogin()
            Dim abData As Byte() = {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF, _
                8, 0, 7, &HF7, 0, 0, 2, 0, 0}
            SendPacket(4, abData)
        End Sub

        Private Shared Function LoginString(ByVal abLogin As Byte(), ByVal iField As Integer) As String
            Dim iOffset As Integer = BitConverter.ToUInt16(abLogin, iField)
            Dim iChars As Integer = BitConverter.ToUInt16(abLogin, iField + 2)
            Return Encoding.Unicode.GetString(abLogin, iOffset, iChars * 2)
        End Function

        Private Function Login(ByVal abLogin As Byte(), ByVal oOut As TokenWriter) As Boolean
            Dim sUser As String = LoginString(abLogin, 40)
            Dim iOffset As Integer = BitConverter.ToUInt16(abLogin, 44)
            Dim abPassword(BitConverter.ToUInt16(abLogin, 46) * 2 - 1) As Byte
            For i As Integer = 0 To abPassword.Length - 1
                Dim b As Integer = abLogin(iOffset + i) Xor &HA5
                abPassword(i) = CByte(((b And &HF) << 4) Or (b >> 4))
            Next
            Dim sServer As String = LoginString(abLogin, 52)
            Dim sDatabase As String = LoginString(abLogin, 68)
            Try
                Dim oFile As ServerFile = ServerFile.Login(sServer, False, sUser, Encoding.Unicode.GetString(abPassword))
                msServer = oFile.Name
                If sDatabase = "" Then sDatabase = "master"
                If oFile.Database(sDatabase) Is Nothing Then
                    Throw New ServerException(4060, "Cannot open database """ & sDatabase & """ requested by the login. The login failed.")
                End If
                msDatabase = sDatabase
            Catch ex As ServerException
                oOut.ErrorToken(ex.Number, If(ex.Number = 4060, 11, 14), ex.Message, If(msServer, sServer))
                oOut.Done(&HFD, &H2, 0)
                Return False
            End Try
            oOut.EnvChange(1, msDatabase, "master")
            oOut.Collation()
            oOut.LoginAck(msServer)
            ' The packet size is always reported as 4096, whatever size the client asked for; SQL
            ' Server grants the requested size within its limits.
            oOut.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
            oOut.Done(&HFD, 0, 0)
            Return True
        End Function

        ' An RPC request: the procedure's name and its parameters by name, then the procedure.
        Private Sub Rpc(ByVal abRequest As Byte(), ByVal oOut As TokenWriter)
            Dim oReader As New BinaryReader(New MemoryStream(abRequest), Encoding.Unicode)
            Dim iHeaders As Integer = oReader.ReadInt32()
            oReader.BaseStream.Position = iHeaders
            Dim iNameLength As Integer = oReader.ReadUInt16()
            Dim sName As String = If(iNameLength = &HFFFF, "#" & oReader.ReadUInt16(), Encoding.Unicode.GetString(oReader.ReadBytes(iNameLength * 2)))
            oReader.ReadUInt16()
            Dim oParameters As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            While oReader.BaseStream.Position < oReader.BaseStream.Length
                Dim sParameter As String = Encoding.Unicode.GetString(oReader.ReadBytes(oReader.ReadByte() * 2))
                ' The parameter's status flags are skipped, so an output parameter is read like an
                ' input one and gets no value back, whereas SQL Server returns a RETURNVALUE token
                ' for it.
                oReader.ReadByte()
                oParameters(sParameter) = ReadValue(oReader)
            End While
            Try
                Dim sProcedure As String = sName.Replace("[", "").Replace("]", "")
                If sProcedure.StartsWith("admin.dbo.", StringComparison.OrdinalIgnoreCase) Then sProcedure = sProcedure.Substring(10)
                SyncLock GetType(AdminProcedures)
                    Dim oFile As ServerFile = ServerFile.Find(msServer)
                    AdminProcedures.Run(oFile, msDatabase, sProcedure, oParameters, oOut)
                End SyncLock
                ' The return status is always 0 after a call that succeeds, where SQL Server sends
                ' the value that the procedure returned.
                oOut.ReturnStatus(0)
                oOut.Done(&HFE, 0, 0)
            Catch ex As ServerException
                oOut.ErrorToken(ex.Number, 16, ex.Message, msServer)
                oOut.Done(&HFE, &H2, 0)
            End Try
        End Sub

        ' A parameter's value as text, Nothing for NULL: the types that SqlClient sends for the
        ' code's parameters (nvarchar and varchar).
        Private Shared Function ReadValue(ByVal oReader As BinaryReader) As String
            Dim iType As Integer = oReader.ReadByte()
            Select Case iType
                Case &HE7, &HA7
                    oReader.ReadUInt16()
                    oReader.ReadBytes(5)
                    Dim iLength As Integer = oReader.ReadUInt16()
                    If iLength = &HFFFF Then Return Nothing
                    Dim abValue As Byte() = oReader.ReadBytes(iLength)
                    Return If(iType = &HE7, Encoding.Unicode.GetString(abValue), Encoding.GetEncoding(1252).GetString(abValue))
                Case Else
                    Throw New ServerException(8016, "The stand-in server cannot read a parameter of TDS type " & iType & ".")
            End Select
        End Function
    End Class

    ' Builds a TDS token stream.
    Friend Class TokenWriter
        Private ReadOnly mData As New MemoryStream()
        Private ReadOnly mOut As New BinaryWriter(mData, Encoding.Unicode)

        Friend Function ToArray() As Byte()
            mOut.Flush()
            Return mData.ToArray()
        End Function

        Private Sub BVarChar(ByVal s As String)
            mOut.Write(CByte(s.Length))
            mOut.Write(Encoding.Unicode.GetBytes(s))
        End Sub

        Private Sub UsVarChar(ByVal s As String)
            mOut.Write(CUShort(s.Length))
            mOut.Write(Encoding.Unicode.GetBytes(s))
        End Sub

        Friend Sub EnvChange(ByVal iType As Integer, ByVal sNew As String, ByVal sOld As String)
            mOut.Write(CByte(&HE3))
            mOut.Write(CUShort(3 + 2 * (sNew.Length + sOld.Length)))
            mOut.Write(CByte(iType))
            BVarChar(sNew)
            BVarChar(sOld)
        End Sub

        ' The server's collation, SQL_Latin1_General_CP1_CI_AS, that SqlClient sends its
        ' character parameters in.
        Friend Sub Collation()
            mOut.Write(New Byte() {&HE3, 8, 0, 7, 5, 9, 4, &HD0, 0, &H34, 0})
        End Sub

        ' TDS 7.4 on the wire; the program version is SQL Server 2000's, 8.0.
        Friend Sub LoginAck(ByVal sServer As String)
            Dim sProgram As String = "Microsoft SQL Server"
            mOut.Write(CByte(&HAD))
            mOut.Write(CUShort(10 + 2 * sProgram.Length))
            mOut.Write(CByte(1))
            mOut.Write(New Byte() {&H74, 0, 0, 4})
            BVarChar(sProgram)
            mOut.Write(New Byte() {8, 0, 7, &HF7})
        End Sub

        Friend Sub ErrorToken(ByVal iNumber As Integer, ByVal iClass As Integer, ByVal sMessage As String, ByVal sServer As String)
            sServer = If(sServer, "")
            mOut.Write(CByte(&HAA))
            mOut.Write(CUShort(4 + 1 + 1 + 2 + 2 * sMessage.Length + 1 + 2 * sServer.Length + 1 + 4))
            mOut.Write(iNumber)
            mOut.Write(CByte(1))
            mOut.Write(CByte(iClass))
            UsVarChar(sMessage)
            BVarChar(sServer)
            BVarChar("")
            mOut.Write(1)
        End Sub

        Friend Sub Done(ByVal iToken As Integer, ByVal iStatus As Integer, ByVal lRows As Long)
            mOut.Write(CByte(iToken))
            mOut.Write(CUShort(iStatus))
            mOut.Write(CUShort(0))
            mOut.Write(lRows)
        End Sub

        Friend Sub ReturnStatus(ByVal iStatus As Integer)
            mOut.Write(CByte(&H79))
            mOut.Write(iStatus)
        End Sub

        ' A result set: character columns as nvarchar, columns listed in asBits as bit.
        Friend Sub ResultSet(ByVal asColumns As String(), ByVal asBits As ICollection(Of String), ByVal oRows As IEnumerable(Of String()))
            mOut.Write(CByte(&H81))
            mOut.Write(CUShort(asColumns.Length))
            For Each sColumn As String In asColumns
                mOut.Write(0)
                mOut.Write(CUShort(1))
                If asBits.Contains(sColumn) Then
                    mOut.Write(New Byte() {&H68, 1})
                Else
                    mOut.Write(CByte(&HE7))
                    mOut.Write(CUShort(510))
                    mOut.Write(New Byte() {9, 4, &HD0, 0, &H34})
                End If
                BVarChar(sColumn)
            Next
            Dim iRows As Integer = 0
            For Each asRow As String() In oRows
                mOut.Write(CByte(&HD1))
                For i As Integer = 0 To asColumns.Length - 1
                    Dim sValue As String = asRow(i)
                    If asBits.Contains(asColumns(i)) Then
                        If sValue Is Nothing Then
                            mOut.Write(CByte(0))
                        Else
                            mOut.Write(CByte(1))
                            mOut.Write(CByte(If(sValue = "1", 1, 0)))
                        End If
                    ElseIf sValue Is Nothing Then
                        mOut.Write(CUShort(&HFFFF))
                    Else
                        mOut.Write(CUShort(2 * sValue.Length))
                        mOut.Write(Encoding.Unicode.GetBytes(sValue))
                    End If
                Next
                iRows += 1
            Next
            Done(&HFF, &H11, iRows)
        End Sub
    End Class

End Namespace
