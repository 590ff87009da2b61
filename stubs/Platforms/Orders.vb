' Shared by the platform stand-ins of this folder: each order put into <data>/<platform>/orders
' (or a sub folder of it) as <order id>.<ext> is given out once and then moved to
' <data>/<platform>/served, where the status routes look it up; or orders are listed by name and
' fetched one by one (Takeaway relay, DeliveryHero).
Imports Newtonsoft.Json.Linq

Module Orders
    Private ReadOnly lockObj As New Object

    ''' <summary>The texts of the waiting orders (of the sub folder) that take accepts (all when Nothing), by file name; they move to served.</summary>
    Function Serve(platform As String, Optional take As Func(Of String, Boolean) = Nothing, Optional subFolder As String = "") As List(Of String)
        Dim result As New List(Of String)
        SyncLock lockObj
            For Each f In New DirectoryInfo(Folder(platform, Path.Combine("orders", subFolder))).GetFiles().OrderBy(Function(x) x.Name)
                Dim text = File.ReadAllText(f.FullName)
                If take IsNot Nothing AndAlso Not take(text) Then Continue For
                result.Add(text)
                Dim target = Path.Combine(Folder(platform, Path.Combine("served", subFolder)), f.Name)
                File.Delete(target)
                f.MoveTo(target)
            Next
        End SyncLock
        Return result
    End Function

    ''' <summary>Whether the order with this id was given out.</summary>
    Function WasServed(platform As String, id As String) As Boolean
        Return Not String.IsNullOrEmpty(id) AndAlso Directory.GetFiles(Folder(platform, "served")).Any(Function(f) Path.GetFileNameWithoutExtension(f) = id)
    End Function

    ''' <summary>Whether the request carries the Authorization of this scheme ("Basic", "Bearer") with a value.</summary>
    Function HasAuth(ctx As HttpListenerContext, scheme As String) As Boolean
        Dim a = ctx.Request.Headers("Authorization")
        Return a IsNot Nothing AndAlso a.StartsWith(scheme & " ") AndAlso a.Length > scheme.Length + 1
    End Function

    ''' <summary>Answers the names of the orders (*.json) in folder as a JSON array when name is Nothing, else the order of that name (404 when there is none).</summary>
    Sub ListOrAnswerOrder(ctx As HttpListenerContext, folder As String, name As String)
        If name Is Nothing Then
            Answer(ctx, 200, New JArray(Directory.GetFiles(folder, "*.json").OrderBy(Function(f) f).Select(Function(f) Path.GetFileNameWithoutExtension(f))).ToString())
        ElseIf File.Exists(Path.Combine(folder, name & ".json")) Then
            Answer(ctx, 200, File.ReadAllText(Path.Combine(folder, name & ".json")))
        Else
            Answer(ctx, 404, "{""message"":""no such order""}")
        End If
    End Sub
End Module
