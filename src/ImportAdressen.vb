Imports IntraSell_DLL
Imports IntraSell_Net_Base.dsAdressen
Imports IntraSell_Net_Base.dsAdressenTableAdapters
Imports System.Text
Imports MySql.Data.MySqlClient
Imports IntraSell_Net_Base.ModuleGlobal

Public Module ImportAdressen
    ''' <summary>
    ''' Looks up the customer and, if none is loaded and a delivery address exists, inserts a new
    ''' ofAdressen row and an 'Online' settings row. Returns the found or new IDNR, or 0 when the
    ''' customer was skipped. Save errors are rethrown.
    ''' </summary>
    Function ImportCustomer(ExtSystem As String, customer As DataRow, deliverAddress As DataRow) As Integer
        Call ModuleLog.WriteLog(String.Format("ImportCustomer von {0} {1}", ExtSystem, customer("lastname")))

        Dim dsAdressen As New dsAdressen
        Dim taAdress As New ofadressenTableAdapter
        Dim taAdressListe As New dsAdressen.ofadressenDataTable()
        Dim taWeitere As New ofadressen_weitereTableAdapter
        Dim taAdressSettings As New ofadressen_settingsTableAdapter
        ' All three adapters use intrasell.MySQLConn, the connection the Update calls below write
        ' through.
        taAdress.Connection = intrasell.MySQLConn
        taWeitere.Connection = intrasell.MySQLConn
        taAdressSettings.Connection = intrasell.MySQLConn

        ' Check if customer exists
        Dim deliveryAddress = BuildDeliveryAddress(deliverAddress)
        Dim idnr As Integer = 0
        ' Name has no wildcard, so it must match the last name except for LIKE patterns it
        ' contains. The address is a prefix match: "Hauptstraße 5" becomes "Hauptstraße 5%", which
        ' also matches "Hauptstraße 5, Stock: 2". An empty delivery address becomes "%", which
        ' matches any address.
        Using cmd As New MySqlCommand("select idnr from ofAdressen where Name like @Name and ((Tel like @Tel and Adresse like @Adresse) or (Ort like @Ort and Status = 'Tisch'))")
            cmd.Parameters.AddWithValue("Name", customer("lastname"))
            Dim tel As String = GetSafeString(customer, "customertelephone")
            cmd.Parameters.AddWithValue("Tel", StripTel(tel))
            cmd.Parameters.AddWithValue("Adresse", deliveryAddress & "%")
            ' Without a delivery address the city pattern is "%", so any 'Tisch' row with this
            ' name matches.
            cmd.Parameters.AddWithValue("Ort", If(deliverAddress Is Nothing, "%", deliverAddress("city")))

            Dim o = intrasell.vars.FirstRow(cmd)
            ' Only a numeric result counts as a hit. The row is then loaded so the count check
            ' below sees it.
            If o IsNot Nothing AndAlso IsNumeric(o) Then
                idnr = CType(o, Integer)
                taAdress.FillByIDNR(taAdressListe, idnr)
            End If
        End Using

        ' Check if customer exists
        If taAdressListe.Rows.Count = 0 Then
            Call ModuleLog.WriteLog(String.Format("Create customer with Vorname {0} and phone {1}", GetSafeString(customer, "firstname"), GetSafeString(customer, "customertelephone")))
            Dim newRow As dsAdressen.ofadressenRow = dsAdressen.ofadressen.NewofadressenRow()

            ' An IDNR found by the lookup is kept even if FillByIDNR loaded no row. Otherwise the
            ' next free one is drawn.
            If idnr = 0 Then
                idnr = intrasell.vars.NextId("ofAdressen", "IDNR", "", True)
            End If

            newRow.Status = "Neu"
            newRow.IDNR = idnr

            ' Left cuts to the given length and leaves shorter strings unchanged. For example, a
            ' 60-character surname keeps its first 50.
            newRow.Firma = Left(GetSafeString(customer, "customerbusinessname"), 255)
            newRow.Name = Left(GetSafeString(customer, "lastname"), 50)
            newRow.Vorname = Left(GetSafeString(customer, "firstname"), 50)
            ' Stored in the same stripped form the lookup compares against, so a later import with
            ' the same number can match.
            newRow.Tel = Left(StripTel(GetSafeString(customer, "customertelephone")), 50)
            newRow.Email = Left(GetSafeString(customer, "email"), 50)
            newRow.AngelegtAn = Now
            newRow.BHReferenz = ExtSystem

            If deliverAddress IsNot Nothing Then

                newRow.Adresse = deliveryAddress

                ' Handle possible PLZ error
                Dim city As String = Left(GetSafeString(deliverAddress, "city"), 50)
                Dim plz As String = Left(GetSafeString(deliverAddress, "postcode"), 20)

                ' A failure while registering the postcode is logged and reported, but the import
                ' continues with the given postcode and city.
                Try
                    If Not String.IsNullOrEmpty(city) AndAlso Not String.IsNullOrEmpty(plz) Then
                        ' Create missing PLZ
                        Call IntraSell_DLL.IntraSellKunden.GetPLZCreateIfNeeded(43, city, plz)
                    End If
                Catch ex As Exception
                    Call ModuleLog.WriteLog($"Fehlerhafte PLZ {plz}: {ex.Message}")
                    Call ModuleMessages.HandleAppError(ex, Nothing, True)
                End Try

                newRow.PLZ = plz
                newRow.Ort = city


                newRow.AngelegtAn = Now
                ' Only added in memory here. Nothing reaches the database before the Update calls.
                dsAdressen.ofadressen.Rows.Add(newRow)

                ' Each new customer gets a settings row with the same IDNR and group 'Online'.
                Dim rAdressSettings As dsAdressen._ofadressen_settingsRow
                rAdressSettings = dsAdressen._ofadressen_settings.New_ofadressen_settingsRow
                rAdressSettings.IDNR = idnr
                rAdressSettings.Kundengruppe = "Online"
                dsAdressen._ofadressen_settings.Rows.Add(rAdressSettings)

            Else
                Call ModuleLog.WriteLog(String.Format("Customer {0} has no delivery address! Skipping import.", GetSafeString(customer, "lastname")))
                ' No customer was written, so none is returned.
                idnr = 0
            End If
        Else
            Call ModuleLog.WriteLog(String.Format("Customer already exists: {0} {1}", GetSafeString(customer, "lastname"), GetSafeString(customer, "customertelephone")))
        End If

        ' Update
        Try
            ' For an existing or skipped customer the tables hold no new rows, so nothing is
            ' written. On error the exception is rethrown after logging, so the caller gets no
            ' IDNR for a failed save.
            taAdress.Update(dsAdressen.ofadressen)
            taWeitere.Update(dsAdressen._ofadressen_weitere)
            taAdressSettings.Update(dsAdressen._ofadressen_settings)
        Catch ex As Exception
            Call ModuleLog.WriteLog(String.Format("Error updating customer data: {0}", ex.Message))
            Call ModuleMessages.HandleAppError(ex, Nothing, False)
            Throw
        End Try

        Return idnr
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing or DBNull, or when reading throws (for example, a column
    ''' the table lacks). Only the throwing case is logged.
    ''' </summary>
    Private Function GetSafeString(row As DataRow, columnName As String) As String
        Try
            Dim value = row(columnName)
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then
                Return value.ToString()
            End If
        Catch ex As Exception
            Call ModuleLog.WriteLog($"GetSafeString error for column {columnName}: {ex.Message}")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Format: Str: Eingang: Stock: Tür:
    ''' </summary>
    ''' <param name="deliverAddress"></param>
    ''' <returns></returns>
    Private Function BuildDeliveryAddress(deliverAddress As DataRow) As String
        ' An absent address gives an empty string, which the lookup turns into the match-all
        ' pattern "%".
        If deliverAddress Is Nothing Then Return String.Empty

        Dim sb As New StringBuilder

        ' Build delivery address from parts
        ' Street name and number
        Dim street As String = GetSafeString(deliverAddress, "street")
        ' Everything hangs on the street: without one, the result is empty even if entrance, floor
        ' or door are set. For example, street "Hauptstraße", housenumber "5", stock "2" and door
        ' "7" give "Hauptstraße 5, Stock: 2, Tür: 7".
        If Not String.IsNullOrEmpty(street) Then
            sb.Append(street)
            Dim housenumber As String = GetSafeString(deliverAddress, "housenumber")
            If Not String.IsNullOrEmpty(housenumber) Then
                sb.Append(" ").Append(housenumber)
            End If

            ' Zusatzfelder
            ' Eingang
            Dim entrance As String = GetSafeString(deliverAddress, "entrance")
            If Not String.IsNullOrEmpty(entrance) Then
                sb.Append(", Eingang: ").Append(entrance)
            End If

            ' Stock
            Dim stock As String = GetSafeString(deliverAddress, "stock")
            If Not String.IsNullOrEmpty(stock) Then
                sb.Append(", Stock: ").Append(stock)
            End If

            ' Türnummer
            Dim door As String = GetSafeString(deliverAddress, "door")
            If Not String.IsNullOrEmpty(door) Then
                sb.Append(", Tür: ").Append(door)
            End If
        End If

        Dim adr As String = sb.ToString
        ' The text is passed through TextUtils.StripUnicodeCharactersFromString and then cut to
        ' 255 characters.
        Return Left(TextUtils.StripUnicodeCharactersFromString(adr), 255)
    End Function

    ''' <summary>
    ''' Keeps digits, spaces and '+', and drops everything else. For example, "+43 (1) 234-56"
    ''' becomes "+43 1 23456". Null or empty input gives an empty string.
    ''' </summary>
    Private Function StripTel(numberWithStrangeChars As String) As String
        If String.IsNullOrEmpty(numberWithStrangeChars) Then Return String.Empty

        Dim sb As New StringBuilder
        ' Only use digits, blanks and plus signs
        For Each c In numberWithStrangeChars
            If Char.IsDigit(c) OrElse c = " " OrElse c = "+" Then
                sb.Append(c)
            End If
        Next

        Return sb.ToString()
    End Function

End Module
