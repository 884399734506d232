Imports System.Web.HttpUtility
Imports System.Net.Sockets
Imports System.Threading
Public Class SocketConnection

    Private mPort As Integer
    Private mAddress As String
    Private mTcpClient As TcpClient
    Private mNetworkStream As NetworkStream
    Private mRead As New Hashtable
    Private mConnected As Boolean
    Public Sub New(ByVal address As String, Optional ByVal port As Integer = 80)
        mPort = port
        mAddress = address
        mConnected = False
    End Sub

    Public Function Connect() As Boolean
        Try
            'Just to make sure there isn't residual leftover that somehow doesn't have the socket closed, dispose all and go directly connect
            If Not Connected Then
                If mTcpClient IsNot Nothing Then mTcpClient.Close()
                mConnected = True
                'Try to open connection
                mTcpClient = New TcpClient
                mTcpClient.Connect(mAddress, mPort)
                mTcpClient.NoDelay = True
                mTcpClient.LingerState.Enabled = False
                'Audit response
                If Not mTcpClient.Connected Then
                    mTcpClient = Nothing
                    mConnected = False
                    Return False
                Else
                    mNetworkStream = mTcpClient.GetStream
                    Return True
                End If
            End If
        Catch ex As Exception
            If mTcpClient IsNot Nothing Then mTcpClient.Close()
            mNetworkStream = Nothing
            mTcpClient = Nothing
            mConnected = False
            Thread.Sleep(2000)
        End Try
        Return False
    End Function

    Public Sub Disconnect(Optional ByVal quiet As Boolean = False)
        If mTcpClient Is Nothing Then Return
        If mTcpClient.Connected Then
            'Send Data Disconnect
            Try
                If Not quiet Then
                    SendLine("Request", "Quit")
                    SendLine("OK")
                End If

                'Just see if there is connection upon which error appeared
                mTcpClient.LingerState.Enabled = False
                mTcpClient.NoDelay = True
            Catch ex As Exception
            End Try
        End If
        Try
            mNetworkStream.Close()
            mTcpClient.Close()
        Catch ex As Exception
        Finally
            mNetworkStream = Nothing
            mTcpClient = Nothing
            mConnected = False
        End Try
    End Sub

    Public Function SendDone() As Long
        Return SendLine("OK")
    End Function

    Public Function SendLine(ByVal header As String, ByVal value As String) As Long
        Return SendLine(header & ": " & UrlEncode(value))
    End Function

    Public Function SendLine(ByVal header As String, ByVal value As Object) As Long
        Return SendLine(header, value.ToString)
    End Function

    Public Function SendLine(ByVal header As String, ByVal values As Object(), Optional ByVal headers As Object() = Nothing) As Long
        Dim s As String = ""
        If headers IsNot Nothing Then
            For i As Integer = 0 To headers.Length - 1
                If i > 0 Then s = s & ","
                s = s & UrlEncode(headers(i).ToString)
            Next
        End If
        If values IsNot Nothing Then
            For i As Integer = 0 To values.Length - 1
                s = s & ";"
                If Not TypeOf values(i) Is Object() Then
                    s = s & UrlEncode(CType(values(i), String))
                Else
                    For j As Integer = 0 To CType(values(i), Object()).Length - 1
                        If j > 0 Then s = s & ","
                        s = s & UrlEncode(CType(CType(values(i), Object())(j), String))
                    Next
                End If
            Next
        End If
        Return SendLine(header & ": " & s)
    End Function

    Public Function SendLine(Optional ByVal value As String = "") As Long
        Dim bytes As Byte() = System.Text.Encoding.ASCII.GetBytes(value & vbCrLf)
        Return Send(bytes)
    End Function

    Public Function Send(ByRef bytes As Byte(), Optional ByVal size As Long = 0) As Long
        'Or size to -1 means send the whole thing. 0 means send nothing and return success and -1 means real failure
        If size = 0 Then size = bytes.Length
        If size <= 0 Then Return size

        If Connected Or Connect() Then
            'Send
            Try
                mNetworkStream.Write(bytes, 0, size)
                Return size
            Catch ex As Exception
                'Handler error
            End Try
        End If
        Return -1
    End Function

    Public Function ClearRead() As Boolean
        Try
            If Connected Then
                'Send data off
                Dim bytes(4096) As Byte
                Do While mNetworkStream.DataAvailable
                    mNetworkStream.Read(bytes, 0, bytes.Length)
                Loop
                Return True
            End If
        Catch ex As Exception
            'Server closed connection
        End Try
        Return False
    End Function

    Public Function ReadAll() As Boolean
        If Not Me.Connected AndAlso Not Connect() Then Return False
        Try
            'Read from server in a loop
            Dim text As String = ""
            Dim done As Boolean = False
            mRead.Clear()
            Do
                Dim bytes(1024) As Byte
                Dim iRead As Integer = mNetworkStream.Read(bytes, 0, bytes.Length)
                text = text & System.Text.Encoding.ASCII.GetString(bytes, 0, iRead)

                If iRead = 0 Then
                    'If Server closes socket, Read will return 0
                    done = True
                End If

                'Header Reading
                While text.IndexOf(vbLf) > 0
                    Dim sLine As String = text.Substring(0, text.IndexOf(vbLf))
                    text = text.Substring(text.IndexOf(vbLf) + 1)

                    'Parse Line, unless line is only done which means we are done too.
                    Dim name As String, value As String
                    If sLine.IndexOf(":") >= 0 Then
                        name = sLine.Substring(0, sLine.IndexOf(":")).Trim
                        value = sLine.Substring(sLine.IndexOf(":") + 1).Trim
                    Else
                        name = sLine.Trim
                        value = ""
                    End If

                    If value.IndexOf(",") >= 0 Or value.IndexOf(";") >= 0 Then
                        'Array
                        Dim lines As String() = value.Split(";")
                        Dim header As String() = New String() {}
                        Dim bHeader As Boolean = True
                        Dim rows As New ArrayList

                        For Each line As String In lines
                            If Not line = "" Then
                                Dim values As String() = line.Split(",")
                                Dim dict As New Hashtable
                                For i As Integer = 0 To values.Length - 1
                                    values(i) = UrlDecode(values(i))
                                Next

                                If bHeader Then
                                    'Read header row and see column count, only need to keep this so as to maintain column count
                                    bHeader = False
                                    header = values
                                ElseIf values.Length > 0 Then
                                    'Read data
                                    For i As Integer = 0 To values.Length - 1
                                        If header.Length - 1 >= i Then
                                            dict.Add(header(i).ToLower, values(i))
                                        Else
                                            dict.Add(i.ToString(), values(i))
                                        End If
                                    Next
                                    rows.Add(dict)
                                End If
                            End If
                        Next
                        mRead.Remove(name.ToLower)
                        mRead.Add(name.ToLower, rows)

                    ElseIf sLine.Trim.ToLower.Equals("ok") Then
                        'Keyword OK, we are done
                        done = True
                    Else
                        'Single value
                        value = UrlDecode(value)
                        mRead.Remove(name.ToLower)
                        mRead.Add(name.ToLower, value)
                    End If
                End While
            Loop Until done

            Return True
        Catch ex As Exception
            'Error reading
            Return False
        End Try
    End Function

    Public Function ReadLine(ByVal name As String) As Object
        'If ReadLine found we return that, else we return nothing client will have to know what kind of value is stored in case we are looking for strings,integer,boolean,arraylist use other read functions to get value with proper type cast
        If mRead.ContainsKey(name.ToLower) Then
            Return mRead(name.ToLower)
        Else
            Return Nothing
        End If
    End Function

    Public Function ReadLineBoolean(ByVal name As String) As Boolean
        Dim value As Object = ReadLine(name)
        If value Is Nothing Then Return False
        Try
            Dim text As String = CType(value, String).ToLower.Trim
            If text = "true" Or text = "yes" Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Try
            If CType(value, Integer) > 0 Then
                Return True
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Function ReadLineLong(ByVal name As String) As Long
        'If ReadLine found we return that, else we return nothing client will have to know what kind of value is stored in case we are looking for strings,integer,boolean,arraylist use other read functions to get value with proper type cast
        Dim value As Object = ReadLine(name)
        If value IsNot Nothing Then
            Try
                Return CType(value, Long)
            Catch ex As Exception
            End Try
        End If
        Return 0
    End Function

    Public Function ReadLineString(ByVal name As String) As String
        'If ReadLine found we return that, else we return nothing client will have to know what kind of value is stored in case we are looking for strings,integer,boolean,arraylist use other read functions to get value with proper type cast
        Dim value As Object = ReadLine(name)
        If value IsNot Nothing Then
            Try
                Return CType(value, String)
            Catch ex As Exception
            End Try
        End If
        Return Nothing
    End Function

    Public Function ReadLineArray(ByVal name As String) As ArrayList
        'If ReadLine found we return that, else we return nothing client will have to know what kind of value is stored in case we are looking for strings,integer,boolean,arraylist use other read functions to get value with proper type cast
        Dim value As Object = ReadLine(name)
        If value IsNot Nothing AndAlso TypeOf value Is ArrayList Then
            Return CType(value, ArrayList)
        Else
            Return Nothing
        End If
    End Function

    Public ReadOnly Property Connected() As Boolean
        Get
            If Not mConnected Then Return False
            If mTcpClient Is Nothing Then Return False
            If Not mTcpClient.Connected Then Return False
            Return True
        End Get
    End Property

End Class
