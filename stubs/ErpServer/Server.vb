''' <summary>
''' Stand-in for the ERP server, which can't be had: answers the client's calls from clients kept in memory.
''' </summary>
Public Class Server
    Private ReadOnly Listener As New HttpListener
    Private ReadOnly Clients As New List(Of ClientInfo)
    Private Session As String

    Public Sub Start(Port As Integer, Session As String)
        Me.Session = Session
        Listener.Prefixes.Add($"http://127.0.0.1:{Port}/")
        Listener.Start()
        Call New Threading.Thread(AddressOf Run) With {.IsBackground = True}.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    Private Sub Run()
        Do
            Dim Context As HttpListenerContext
            Try
                Context = Listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Dim Reply = Handle(Context.Request)
            Dim Bytes = Text.Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(New With {.Code = Reply.Code, .Data = Reply.Data}))
            Context.Response.OutputStream.Write(Bytes, 0, Bytes.Length)
            Context.Response.Close()
        Loop
    End Sub

    Private Function Handle(Request As HttpListenerRequest) As (Code As Integer, Data As String)
        If Request.QueryString("version") <> "20210531" Then Return (StateCode.Version, Nothing)
        If Request.Cookies("erp_session")?.Value <> Session Then Return (StateCode.User, Nothing)
        Try
            Dim Body = New IO.StreamReader(Request.InputStream).ReadToEnd()
            Dim Json = JToken.Parse(Web.HttpUtility.ParseQueryString(Body)("request"))
            Select Case Request.Url.AbsolutePath
                Case "/Upload" : Return Upload(Json.ToObject(Of ClientInfo))
                Case "/Export" : Return Export(Json("Ids").ToObject(Of Integer()))
            End Select
        Catch ex As Exception
            Return (StateCode.Field, Nothing)
        End Try
        Return (StateCode.NotImpt, Nothing)
    End Function

    Private Function Upload(Info As ClientInfo) As (Integer, String)
        If String.IsNullOrWhiteSpace(Info?.Name) Then Return (Client.Upload.Results.ParameterError, Nothing)
        If Not Text.RegularExpressions.Regex.IsMatch(If(Info.Email, ""), "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then Return (Client.Upload.Results.EmailError, Nothing)
        If Not Text.RegularExpressions.Regex.IsMatch(If(Info.Phone, ""), "^[0-9]+$") Then Return (Client.Upload.Results.PhoneError, Nothing)
        If Clients.Any(Function(c) c.Email = Info.Email OrElse c.Phone = Info.Phone) Then Return (Client.Upload.Results.ClientExist, Nothing)
        Info.Id = Clients.Count + 1
        Clients.Add(Info)
        Return (StateCode.Success, Info.Id)
    End Function

    Private Function Export(Ids As Integer()) As (Integer, String)
        Dim Found = Clients.Where(Function(c) Ids.Contains(c.Id)).ToList()
        If Found.Count = 0 Then Return (Client.Export.Results.ClientNotExist, Nothing)
        Return (If(Found.Count < Ids.Distinct.Count, Client.Export.Results.ClientError, StateCode.Success), JsonConvert.SerializeObject(Found))
    End Function
End Class

''' <summary>
''' 客户
''' </summary>
Public Class ClientInfo
    Inherits Sy.Data.JsonObject
    Public Id As Integer
    Public Name, Email, Phone As String
    Public Source As ClientSource
End Class
