' Turns one stored sales transaction, loaded by type and number, into a JObject describing a
' delivery order: id, provider, order number, drop-off location with required time, contact and
' address, and a list of line items. Convert fills a fresh dsVorgaenge, reads its transaction row,
' first address row and property rows, and takes the restaurant id from the settings object
' created in the constructor. No other state is kept between calls.
Option Explicit On

Imports Newtonsoft.Json.Linq
Imports IntraSell_Net_Base.ModuleBuchVorgangDaten
Imports IntraSell_Net_Base.ModulePrint
Imports IntraSell_Net_Base.TextUtils
Imports IntraSell_DLL
Imports IntraSell_Net_Base
Imports System.Text.RegularExpressions
Public Class ConvertVorgangToNinjaOrder

    Private settings As ClassSettings

    Public Sub New()
        settings = New ClassSettings()
    End Sub

    ''' <summary>
    ''' Expects LadeVorgangNummer to fill at least one buchvorgang row and one ofadressen row; with
    ''' none, the Rows(0) lookups throw and the exception leaves Convert. Only the first row of each
    ''' table is used.
    ''' </summary>
    Public Function Convert(Typ As String, Nummer As Integer) As JObject

        Dim ds As dsVorgaenge = New dsVorgaenge
        LadeVorgangNummer(ds, Typ, Nummer)
        Dim vorgang As dsVorgaenge.buchvorgangRow = ds.buchvorgang.Rows(0)
        Dim adr As dsVorgaenge.ofadressenRow = ds.ofadressen.Rows(0)
        Dim eigenschaften As New List(Of dsVorgaenge.buchvorgaengeeigenschaftenRow)
        If Not ds.buchvorgaengeeigenschaften.Rows Is Nothing Then
            For Each e In ds.buchvorgaengeeigenschaften.Rows
                eigenschaften.Add(e)
            Next
        End If
        'restaurant_id = ID in unseren Datenbank (von ninja bekommen) Z.B. 132
        Dim id As String
        Dim restaurant_id = settings.Read("Ninja_restaurant_id")
        ' For example, restaurant id "132", Typ "R" and Nummer 5 give "ninja:132:R5"; the same id
        ' is embedded in both confirm URLs below.
        id = "ninja:" & restaurant_id & ":" & Typ & Nummer

        Dim j As New JObject
        'id = ninja_provider ninja_provider_vendor_id vorgangstyp und nummer
        j.Add("id", id)

        'unterscheidung mit system. eigenschaft nicht möglich
        'fooda takeaway, eat.at . wolt foodora bradavik (weborder.pro bzw. ninja)
        'lieferando /takeaway 
        'wenn noch kein system da ist - dann intrasell
        If vorgang.System Is Nothing Then
            j.Add("provider", "intraSell")
        Else

            ' The Contains checks are case-sensitive and run before the fallback, so only
            ' exact-case substrings are remapped; any other system value is sent lowercased as its
            ' own provider name.
            If vorgang.System.Contains("bradavik") OrElse vorgang.System.Contains("takeaway") Then
                j.Add("provider", "lieferando")
            ElseIf vorgang.System.Contains("mjam") Then
                j.Add("provider", "foodora")
            Else
                j.Add("provider", vorgang.System.ToLower())
            End If
        End If

        j.Add("provider_vendor_id", settings.Read("Ninja_restaurant_id"))

        '--> nummer kommt von ninja als orderCode
        'Wir sollten die Bestellnummer aus unserem Bestellsystem senden (z.n.)
        'nur order_number to send
        Try

            ' Takes the value of the first property named EXTERNE_REFERENZ; when none exists, or
            ' the lookup throws, the number falls back to type plus number, the same text that
            ' ends the id.
            Dim NummerEigenschaft = eigenschaften.Where(Function(e) e.Name = "EXTERNE_REFERENZ").Select(Function(e) e.Value).FirstOrDefault()
            If NummerEigenschaft IsNot Nothing Then
                j.Add("number", NummerEigenschaft)
            Else
                j.Add("number", Typ & Nummer)
            End If
        Catch ex As Exception
            'falls eigenschaft nicht da ist (ex.)
            j.Add("number", Typ & Nummer)
        End Try
        'The URL that will be used by ninja to confirm the order
        Dim confirm_url = "https://weborder.pro/NinjaConfirmProxy.html" & "?provider_vendor_id=" & settings.Read("Ninja_restaurant_id") & "&orderId=" & id & "&status=Zugestellt"
        ' Both URLs carry the full id built above and are written to the log.
        Dim confirm_urlapi = String.Format("https://weborder.pro/be/confirm/{0}?status=Zugestellt", id)
        ModuleLog.WriteLog("confirm_url (browser,mail): " & confirm_url)
        ModuleLog.WriteLog("confirm_url_api: " & confirm_urlapi)

        Dim loc = New JObject
        j.Add("dropoff_location", loc)
        ' The instructions text always starts with the payment label, so a null payment method
        ' still yields the bare prefix.
        loc.Add("instructions", "Zahlungsmethode:" & If(vorgang.IsZahlungsMethodeNull(), "", vorgang.ZahlungsMethode))
        If Not vorgang.IsSummeBruttoNull() Then
            j.Add("items_total", vorgang.SummeBrutto)
        End If

        Dim custom_headers = New JObject
        custom_headers.Add("isIntraSellExport", "true")
        custom_headers.Add("intraSellVorgangTyp", Typ)
        custom_headers.Add("intraSellVorgangNummer", Nummer)
        If Not vorgang.IsWoherNull() Then
            custom_headers.Add("intraSellWoher", vorgang.Woher)
        End If
        custom_headers.Add("restaurantId", restaurant_id)
        custom_headers.Add("orderDate", vorgang.Datum)
        If Not vorgang.IsTransportMethodeNull() Then
            custom_headers.Add("orderType", vorgang.TransportMethode)
        End If

        If Not vorgang.IsZahlungsMethodeNull() Then
            custom_headers.Add("paymentMethod", vorgang.ZahlungsMethode)
        End If
        custom_headers.Add("remark", vorgang.Notiz)
        If Not vorgang.IsStatusNull() Then
            custom_headers.Add("status", vorgang.Status)
        End If

        ' Now applies when Zustellzeit is null or no date, e.g. "sofort".
        Dim reqtime = Now
        ' Zustellzeit is parsed as local time using the current culture; the result is converted
        ' to UTC and formatted with a literal Z, so 18:30 local in a UTC+2 zone becomes 16:30:00Z.
        If Not vorgang.IsZustellzeitNull() Then
            Dim zustellzeit As String = vorgang.Zustellzeit
            If zustellzeit IsNot Nothing Then
                If Not DateTime.TryParse(zustellzeit, reqtime) Then reqtime = Now
            End If
        End If

        Dim req = reqtime.AddMinutes(0).ToUniversalTime.ToString("yyyy-MM-ddTHH:mm:ssZ")
        loc.Add("required_at", req)

        Dim contact = New JObject

        If Not adr.IsNameNull() Then
            contact.Add("last_name", adr.Name)
        End If
        If Not adr.IsVornameNull() Then
            contact.Add("first_name", adr.Vorname)
        End If
        If Not adr.IsEmailNull() Then
            contact.Add("email", adr.Email)
        End If

        ' Tel wins over Mobil, and an empty string counts as missing for both; the fixed country
        ' prefix is used only when neither has a value.
        If Not adr.IsTelNull() AndAlso Not String.IsNullOrEmpty(adr.Tel) Then
            contact.Add("phone", adr.Tel)
        Else
            If Not adr.IsMobilNull() AndAlso Not String.IsNullOrEmpty(adr.Mobil) Then
                contact.Add("phone", adr.Mobil)
                'phone is required
            Else
                contact.Add("phone", "+43")
            End If
        End If
        loc.Add("contact", contact)

        Dim addr = New JObject

        If Not adr.IsFirmaNull() Then
            addr.Add("company", adr.Firma)
        End If
        If Not adr.IsOrtNull() Then
            addr.Add("city", adr.Ort)
        End If
        If Not adr.IsPLZNull() Then
            addr.Add("postcode", adr.PLZ)
        End If
        If Not adr.IsAdresseNull() Then

            ' str(5223 A), tor(2F, links) wird für str, floor, door
            'vorname nachname, straße, stock, tür
            'parkplatz name

            Dim s As String = adr.Adresse
            ' The address is split on every comma: part one is the street as is, part two the
            ' floor with any Stock: label removed and trimmed, part three the door; further parts
            ' are ignored. For example "Hauptstr 1, Stock: 2, Tür 5" gives street "Hauptstr 1",
            ' floor "2" and door "5".
            Dim rs() As String = s.Split(",")

            addr.Add("street", rs(0))
            If rs.Count > 1 AndAlso rs(1) IsNot Nothing Then
                addr.Add("floor", rs(1).Replace("Stock:", "").Trim)
            End If

            If rs.Count > 2 AndAlso rs(2) IsNot Nothing Then

                Dim door As String = ""
                ' Only the first run of digits is kept, so "Tür 12a" gives door 12, and a part
                ' without digits adds no door key.
                Dim m As Match = Regex.Match(rs(2), "\d+")
                If m.Success Then
                    door = m.Groups(0).Value
                    addr.Add("door", door)
                End If
            End If
        End If

        ' The country is fixed regardless of the address data.
        addr.Add("country", "AT")

        loc.Add("address", addr)

        Dim items = New JArray

        For Each pos As dsVorgaenge._buchvorgang_artikelRow In ds._buchvorgang_artikel.Rows
            Dim item = New JObject
            Dim tst = TextUtils.StripUnicodeCharactersFromString(pos.Bezeichnung)

            item.Add("name", tst)
            item.Add("quantity", pos.Stk)

            ' The line total is gross unit price times quantity, e.g. 4.50 and 2 pieces give 9.00;
            ' item names pass through StripUnicodeCharactersFromString first.
            item.Add("total", (pos.Preis_Brutto * pos.Stk))
            items.Add(item)
        Next

        j.Add("items", items)

        Return j

    End Function


End Class
