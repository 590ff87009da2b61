' Stand-in for the DeinRestaurant partner API (DeinRestaurant_api_url, here
' http://localhost:<port>/deinrestaurant/): the routes of the TalleLor stand-in (TalleLor.vb), the
' branch named by partner_id; orders in <data>/deinrestaurant/orders/<id>.json.
Module DeinRestaurant
    Function Route(ctx As HttpListenerContext, body As String) As Boolean
        Return TalleLor.Handle(ctx, body, "deinrestaurant", "partner_id")
    End Function
End Module
