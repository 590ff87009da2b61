' Imports a customer from an external system into the ofAdressen table and returns the address
' IDNR. It first builds a street string from the delivery address, then looks for an existing
' address by last name, cleaned phone number and street prefix. If none is found, it creates a new
' address row plus a settings row; if one is found, it only reloads it. All three table adapters
' share intrasell.MySQLConn and write their tables at the end.
Imports IntraSell_Net_Base
Imports IntraSell_DLL
Imports MySql.Data.MySqlClient

Module ImportAdressen

    ''' <summary>
    ''' Returns the IDNR of the matched address, a newly created IDNR, or 0 when no delivery address
    ''' is given.
    ''' </summary>
    Public Function ImportCustomer(ExtSystem As String, customer As DataRow, deliverAddress As DataRow)
        Log("ImportCustomer von " & ExtSystem & " " & customer("lastname"))

        Dim dsA As New dsAdressen
        Dim taA As New dsAdressenTableAdapters.ofadressenTableAdapter
        Dim tableA As New dsAdressen.ofadressenDataTable

        Dim taW As New dsAdressenTableAdapters.ofadressen_weitereTableAdapter
        Dim tableW As New dsAdressen._ofadressen_weitereDataTable

        Dim taS As New dsAdressenTableAdapters.ofadressen_settingsTableAdapter

        taA.Connection = intrasell.MySQLConn
        taW.Connection = intrasell.MySQLConn
        taS.Connection = intrasell.MySQLConn

        ' *** Adressdaten aufbereiten
        '*** Herauszufinden ob dieser Adresse bereits existiert
        Dim Strasse As String = ""
        ' Each optional part has its own Try, so a missing column or a failed comparison skips
        ' only that part. For example, street "Hauptstraße", housenumber "5" and stock "2" give
        ' "Hauptstraße 5, Stock: 2".
        If Not IsNothing(deliverAddress) Then
            Strasse = deliverAddress("street")
            Try
                Strasse += " " & deliverAddress("housenumber")
            Catch ex As Exception

            End Try
            Try
                If deliverAddress("entrance") <> "" Then
                    Strasse += ", Eingang: " & deliverAddress("entrance")
                End If
            Catch ex As Exception

            End Try
            Try
                If deliverAddress("stock") <> "" Then
                    Strasse += ", Stock: " & deliverAddress("stock")
                End If
            Catch ex As Exception

            End Try
            Try
                If deliverAddress("door") <> "" Then
                    Strasse += ", Tür: " & deliverAddress("door")
                End If
            Catch ex As Exception

            End Try
        End If
        ' Name and Tel match exactly unless they contain LIKE wildcards, while Adresse is a prefix
        ' match. Without a delivery address, Strasse is empty and the pattern "%" matches any
        ' address.
        Dim q As New MySqlCommand("select idnr from ofAdressen where Name like @Name and Tel like @Tel and Adresse like @Adresse")

        q.Parameters.AddWithValue("Name", customer("lastname"))
        ' The phone number is stripped the same way as when it is stored, so both sides are
        ' compared in the same format.
        q.Parameters.AddWithValue("Tel", StripTel(customer("customertelephone")))
        q.Parameters.AddWithValue("Adresse", Strasse & "%")

        Dim AdressId = intrasell.vars.FirstRow(q)
        ' The address is loaded only when a numeric IDNR came back; otherwise tableA stays empty
        ' and the create branch runs.
        If Not AdressId Is Nothing And IsNumeric(AdressId) Then
            taA.FillByIDNR(tableA, AdressId)
        End If


        If tableA.Rows.Count = 0 Then 'Kunde hinzufügen
            Log(("Create customer with Vorname " & customer("firstname") & " and customer.customertelephone " & customer("customertelephone")))

            ' *** Adressdaten schreiben

            Dim newrow = dsA.ofadressen.NewofadressenRow()
            ' The new IDNR is used for both the address row and its settings row.
            AdressId = intrasell.vars.NextId("ofAdressen", "IDNR", "", True)
            newrow.Status = "Neu"
            newrow.IDNR = AdressId
            ' Left cuts each value to the column length it is written to.
            newrow.Firma = Left(customer("customerbusinessname").ToString, 255)
            newrow.Name = Left(customer("lastname"), 50)
            newrow.Vorname = Left(customer("firstname"), 50)
            newrow.Tel = Left(StripTel(customer("customertelephone")), 50)
            ' If the email cannot be set, the failure is only logged and the customer is created
            ' without an email.
            Try
                newrow.Email = Left(customer("email"), 50)
            Catch ex As Exception
                Log("Cannot set customer email, because of " & ex.Message)
                Log(ex)
            End Try
            newrow.AngelegtAn = DateAndTime.Now
            newrow.BHReferenz = ExtSystem
            Dim row As DataRow = deliverAddress
            If Not IsNothing(row) Then
                newrow.Adresse = Left(Strasse, 255)
                Try
                    ' The postcode entry is ensured only when both city and postcode are
                    ' non-empty; errors are logged and the import continues.
                    If row("city") <> "" AndAlso row("postcode") <> "" Then
                        GetPLZCreateIfNeeded(43, row("city"), row("postcode")) ' Hardcodiert Österreich
                    End If
                Catch ex As Exception
                    Log($"Fehlerhafte PLZ {row("postcode")}")
                    Log(ex.Message)
                End Try
                newrow.PLZ = Left(row("postcode"), 20)
                newrow.Ort = Left(row("city"), 50)

                newrow.AngelegtAn = DateAndTime.Now

                dsA.ofadressen.Rows.Add(newrow)

                ' Each new address gets a matching settings row with the same IDNR and customer
                ' group "Online".
                Dim rowsettings = dsA._ofadressen_settings.New_ofadressen_settingsRow
                rowsettings.IDNR = AdressId
                rowsettings.Kundengruppe = "Online"
                dsA._ofadressen_settings.Rows.Add(rowsettings)
            Else
                ' No row is added in this case, so the updates below write nothing for this
                ' customer and no customer is returned.
                Log("customer with lastanme " & customer("lastname") & " has no address! Cancel import in IntraSell.")
                AdressId = 0
            End If
        Else
            ' An existing customer is not changed; loading it into dsA gives the Update calls
            ' below no changes to write for it.
            Log(("won't update, customer exists " & customer("lastname") & " " & customer("customertelephone")))
            taA.FillByIDNR(dsA.ofadressen, AdressId)
        End If

        ' Order of writes: addresses first, then the additional-address table (never filled here),
        ' then settings.
        taA.Update(dsA.ofadressen)
        taW.Update(dsA._ofadressen_weitere)
        taS.Update(dsA._ofadressen_settings)

        Return AdressId

    End Function
    ''' <summary>
    ''' Keeps only spaces, "+" and digits. For example, "+43 (1) 234-56" becomes "+43 1 23456";
    ''' Nothing gives "" because Len returns 0.
    ''' </summary>
    Private Function StripTel(numberWithStrangeChars As String)

        Dim cleanNumber = ""

        For i = 0 To Len(numberWithStrangeChars) - 1
            Dim letter = numberWithStrangeChars.Substring(i, 1)
            If (letter = " ") Or (letter = "+") Or (letter >= "0" And letter <= "9") Then
                cleanNumber += letter
            End If
        Next


        Return cleanNumber
    End Function

End Module
