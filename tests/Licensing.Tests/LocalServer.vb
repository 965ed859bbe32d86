' Test fixture (not a product part), also compiled into tests/ToolsAddin.Tests.
Imports System.Net

''' <summary>
''' A web server on 127.0.0.1 that answers the base address and the paths in Files (with their text)
''' with 200 and anything else with 404, so the base URL probe of the product finds it and no other
''' address is asked.
''' </summary>
Friend Class LocalServer
    Implements IDisposable

    Private ReadOnly _Listener As New HttpListener
    Public ReadOnly BaseURL As String
    Public ReadOnly Files As New Dictionary(Of String, String)

    Public Sub New()
        Dim Probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        BaseURL = "http://127.0.0.1:" & Port
        _Listener.Prefixes.Add(BaseURL & "/")
        _Listener.Start()
        _Listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    Private Sub Answer(result As IAsyncResult)
        Try
            Dim Context As HttpListenerContext = _Listener.EndGetContext(result)
            _Listener.BeginGetContext(AddressOf Answer, Nothing)
            Dim Body As String = Nothing
            Dim Found As Boolean = Files.TryGetValue(Context.Request.Url.AbsolutePath, Body)
            Context.Response.StatusCode = If(Context.Request.Url.AbsolutePath = "/" OrElse Found, 200, 404)
            If Found AndAlso Context.Request.HttpMethod = "GET" Then
                Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(Body)
                Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            End If
            Context.Response.Close()
        Catch ex As Exception
            ' listener stopped
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            _Listener.Stop()
            _Listener.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
