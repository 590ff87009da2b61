' Shared by the platform stand-ins of this folder (AppSmart, HungryLama, eCaupo, APro, TalleLor,
' DeinRestaurant): each order put into <data>/<platform>/orders as <order id>.<ext> is given out
' once and then moved to <data>/<platform>/served, where the status routes look it up.
Module Orders
    Private ReadOnly lockObj As New Object

    ''' <summary>The texts of the waiting orders that take accepts (all when Nothing), by file name; they move to served.</summary>
    Function Serve(platform As String, Optional take As Func(Of String, Boolean) = Nothing) As List(Of String)
        Dim result As New List(Of String)
        SyncLock lockObj
            For Each f In New DirectoryInfo(Folder(platform, "orders")).GetFiles().OrderBy(Function(x) x.Name)
                Dim text = File.ReadAllText(f.FullName)
                If take IsNot Nothing AndAlso Not take(text) Then Continue For
                result.Add(text)
                Dim target = Path.Combine(Folder(platform, "served"), f.Name)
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
End Module
