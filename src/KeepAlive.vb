' Runs as a service that checks whether the host in Url can be reached and reports it to a server
' every ten minutes. The constructor prepares the directory and file and logs startup, then
' creates the timer; OnStart and OnStop start and stop it. On each tick, getPing turns the ping
' results into a percentage. If that percentage is inside the allowed range, WriteData builds the
' request body in the shared DataSend field and SendData posts it to the server's /api/ari
' endpoint, so WriteData must run before SendData. Failures are written to PathLog through
' WriteLog rather than thrown.
Imports System.IO
Imports System.Threading

Public Class KeepAlive
    Private NewXML As ClassXML()

    Private oTimer As Timers.Timer = Nothing

    Private Sub New()
        MyBase.New()

        ' In case you need to add custom code after the call to InitializeComponent
        InitializeComponent()
        ' This runs before the first WriteLog call, and any failure inside it is only logged, so
        ' construction still goes on.
        CreateDirectoryAndFile()
        WriteLog("INICIO DE SERVICIO KEEPALIVE")
        ' Create and set up the object
        oTimer = New Timers.Timer(600000)  ' Alle 10 Minuten
        ' System.Timers.Timer repeats by default, so Elapsed fires every interval on a thread-pool
        ' thread until OnStop.
        AddHandler oTimer.Elapsed, AddressOf oTimer_Elapsed

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. This method should set things
        ' in motion so your service can do its work.)

        ' Start the count
        oTimer.Start()

    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        oTimer.Stop()
    End Sub

    ''' <summary>
    ''' WriteData sets this and SendData reads it; a failed WriteData leaves it empty.
    ''' </summary>
    Dim DataSend As String = ""

    Private Sub oTimer_Elapsed()
        ' With MaxPing = 5 and 4 replies, the percentage is 80.
        Dim Percentage As Integer = getPing
        ' Both bounds are inclusive; outside them nothing is sent for this tick.
        If Percentage >= MinPercentage And Percentage <= MaxPercentage Then
            WriteData("1", Percentage.ToString)
            SendData()
        End If

    End Sub

    Private Function getPing() As Integer
        Dim SUM As Integer = 0
        ' A thrown ping ends the loop early, but the count is still divided by MaxPing.
        Try
            For x = 1 To MaxPing
                If My.Computer.Network.Ping(Url, 1000) Then
                    SUM += 1
                End If
            Next
        Catch ex As Exception
            WriteLog("error for getPing: " & ex.ToString)
        End Try

        ' / gives a Double and Convert.ToInt32 rounds half to even: 2 of 3 gives 66.67, so 67; 1
        ' of 8 gives 12.5, so 12.
        Return Convert.ToInt32((SUM * 100) / MaxPing)
    End Function

    Private Sub SendData()
        Try
            ' The response text is discarded, and post catches its own errors.
            post(getServer() & "/api/ari", DataSend, 10000, False)
            Thread.Sleep(1000)
        Catch ex As Exception
            WriteLog("POST RETRY ERROR: " & ex.ToString)
        End Try
    End Sub

    Function post(ByVal address As String, ByVal mensaje As String, ByVal timeOut As Integer, ByVal encriptado As Boolean) As String
        ' On any failure the error is logged and this is returned with " Error." appended, so post
        ' never throws to its caller.
        Dim repString As String = "_NULL"

        Try


            Dim myrequest As System.Net.WebRequest

            ' ContentLength is the UTF-8 byte count, not the character count; "ñ" is two bytes.
            myrequest = System.Net.WebRequest.Create(address)
            myrequest.Method = "POST"

            Dim _Encoding As System.Text.Encoding = System.Text.Encoding.UTF8
            Dim _ByteData() As Byte

            _ByteData = _Encoding.GetBytes(mensaje)

            myrequest.Timeout = timeOut
            myrequest.ContentType = "application/x-www-form-urlencoded"
            myrequest.ContentLength = _ByteData.Length

            Dim _Stream As System.IO.Stream
            _Stream = myrequest.GetRequestStream()
            ' The request stream is closed before GetResponse so the body is complete.
            Using _Stream
                _Stream.Write(_ByteData, 0, _ByteData.Length)
            End Using

            Using myresponse As System.Net.WebResponse = myrequest.GetResponse()
                _Stream = myresponse.GetResponseStream()
                Using _Reader As New System.IO.StreamReader(_Stream)
                    repString = _Reader.ReadToEnd()
                End Using
            End Using
            Return repString
        Catch ex As Exception
            WriteLog("Error post: " & ex.ToString)
            ' Returns "_NULL Error." when nothing was read.
            Return repString & " Error."
        End Try

    End Function

    Private Function getMac() As String
        Return VARS.QOE.GetString("QOE", "WORKINGID", "")
    End Function

    Private Function getServer() As String
        Return VARS.QOE.GetString("QOE", "SERVER1", "http://qos.example")
    End Function

    Public Sub WriteData(ByVal Available As String, ByVal Percentage As String)
        Try
            ' This gives, for example, "mac=ID&unixTime=BSW123&percentaje=80"; values are not
            ' URL-encoded.
            DataSend = "mac=" + getMac() + "&unixTime=BSW" + getUnixTimeNow.ToString() + "&percentaje=" + Percentage
            Thread.Sleep(1000)
        Catch ex As Exception
            WriteLog("Error WriteData: " & ex.ToString)
            DataSend = ""
        End Try
    End Sub

    Private Function getUnixTimeNow() As Double
        Dim dNow As DateTime = DateTime.Now
        ' Dropping the milliseconds makes TotalSeconds a whole number, so ToString prints no
        ' decimal point.
        Dim dNowSeconds As DateTime = New DateTime(dNow.Year, dNow.Month, dNow.Day, _
                                            dNow.Hour, dNow.Minute, dNow.Second)
        Dim dEpoch As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0)

        ' The difference is taken from the local clock, not UTC.
        Dim diff As TimeSpan = dNowSeconds - dEpoch

        Return diff.TotalSeconds
    End Function


    Private Sub CreateDirectoryAndFile()
        ' create directory and file
        Try

            If Not System.IO.Directory.Exists("c:\sonda\KeepAlive") = True Then
                System.IO.Directory.CreateDirectory("c:\sonda\KeepAlive")
            End If

        Catch ex As Exception
            WriteLog("Error Create Directory: " & ex.ToString)
        End Try

        ' Kept in its own Try block so the file is still attempted if creating the directory
        ' failed.
        Try
            If Not System.IO.File.Exists(PathArchive) = True Then
                System.IO.File.Create(PathArchive)
            End If
        Catch ex As Exception
            WriteLog("Error Create File: " & ex.ToString)
        End Try
    End Sub

    Public Sub WriteLog(ByVal Messeger As String)
        ' Write Debug file
        Try
            Dim strPath As String = PathLog
            Dim oDate As Date = Date.Now.TimeOfDay.ToString
            ' Append mode creates the file when it is missing, and each call opens and closes the
            ' file.
            Dim s As FileStream = New FileStream(strPath, FileMode.Append, FileAccess.Write)
            Dim s1 As StreamWriter = New StreamWriter(s)
            s1.Write(oDate & " - " & Messeger & vbNewLine)
            s1.Close()
            s.Close()
        Catch ex As Exception
            Debug.WriteLine("Error Writelog: " & ex.ToString)
        End Try
    End Sub


End Class
