' Stand-in for HFS (the small HTTP file server) on 127.0.0.1, sharing one folder as the app reads it:
' /~files.lst?recursive lists every file below the folder as one absolute, URL-encoded address a line;
' a folder's address gives an HTML page listing its entries, one table row over two lines, the first
' holding its <a href="name"> (folders end with "/"), with the listing starting 163 characters after
' "<table "; a file's address gives its bytes.
Imports System.IO
Imports System.Net
Imports System.Text

Public Class HfsServer
    Private ReadOnly Listener As New HttpListener()
    Private ReadOnly Root As String

    Public Sub New(folder As String, port As Integer)
        Root = Path.GetFullPath(folder).TrimEnd("/"c) & "/"
        Listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        Listener.Start()
        Dim serving As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        serving.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Close()
    End Sub

    Private Sub Serve()
        While Listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = Listener.GetContext()
            Catch ex As HttpListenerException
                Return
            Catch ex As ObjectDisposedException
                Return
            End Try
            Try
                Answer(context)
            Catch ex As HttpListenerException
                ' The phone went away before the answer was sent.
            End Try
        End While
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Dim response As HttpListenerResponse = context.Response
        Dim address As String = Uri.UnescapeDataString(context.Request.Url.AbsolutePath)
        Dim local As String = Path.GetFullPath(Path.Combine(Root, address.TrimStart("/"c)))
        Dim body As Byte()
        If address = "/~files.lst" Then
            Dim site As String = "http://" & context.Request.Url.Authority & "/"
            Dim lines = Directory.GetFiles(Root, "*", SearchOption.AllDirectories).OrderBy(Function(f) f, StringComparer.Ordinal).
                Select(Function(f) site & String.Join("/", f.Substring(Root.Length).Split("/"c).Select(AddressOf Uri.EscapeDataString)))
            body = Encoding.UTF8.GetBytes(String.Join(vbCrLf, lines) & vbCrLf)
            response.ContentType = "text/plain; charset=utf-8"
        ElseIf Not (local & "/").StartsWith(Root) Then
            response.StatusCode = 404
            body = Encoding.UTF8.GetBytes("Not found")
        ElseIf Directory.Exists(local) Then
            body = Encoding.UTF8.GetBytes(FolderPage(address, local))
            response.ContentType = "text/html; charset=utf-8"
        ElseIf File.Exists(local) Then
            body = File.ReadAllBytes(local)
            response.ContentType = "application/octet-stream"
        Else
            response.StatusCode = 404
            body = Encoding.UTF8.GetBytes("<html><body>Not found</body></html>")
        End If
        response.ContentLength64 = body.Length
        response.OutputStream.Write(body, 0, body.Length)
        response.Close()
    End Sub

    ''' <summary>An empty folder's page says so instead of showing a listing, as HFS does.</summary>
    Private Function FolderPage(address As String, local As String) As String
        Dim page As New StringBuilder("<html><head><title>HFS " & WebUtility.HtmlEncode(address) & "</title></head><body>" & vbLf)
        Dim entries = Directory.GetDirectories(local).OrderBy(Function(d) d, StringComparer.Ordinal).Select(Function(d) Path.GetFileName(d) & "/").
            Concat(Directory.GetFiles(local).OrderBy(Function(f) f, StringComparer.Ordinal).Select(AddressOf Path.GetFileName)).ToList()
        If entries.Count = 0 Then
            page.Append("<div>No files in this folder</div>" & vbLf)
        Else
            page.Append("<table cellpadding=""5"" class=""listing""><tr><th>Name</th><th>Size</th><th>Last modified</th></tr>".PadRight(163) & vbLf)
            For Each entry In entries
                Dim href As String = Uri.EscapeDataString(entry.TrimEnd("/"c)) & If(entry.EndsWith("/"), "/", "")
                Dim info As FileSystemInfo = If(entry.EndsWith("/"), New DirectoryInfo(Path.Combine(local, entry)), New FileInfo(Path.Combine(local, entry)))
                Dim size As String = If(TypeOf info Is FileInfo, CType(info, FileInfo).Length & " B", "folder")
                page.Append("<tr><td><a href=""" & href & """>" & WebUtility.HtmlEncode(entry) & "</a></td>" & vbLf & "<td>" & size & "</td><td>" & info.LastWriteTime.ToString("dd-MM-yyyy HH:mm") & "</td></tr>" & vbLf)
            Next
            page.Append("</table>" & vbLf)
        End If
        Return page.Append("</body></html>" & vbLf).ToString()
    End Function
End Class
