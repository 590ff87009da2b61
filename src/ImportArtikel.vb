Imports System.Security.Cryptography
Imports System.Text
Imports IntraSell_DLL
Imports MySql.Data.MySqlClient

''' <summary>
''' Finds or creates the IntraSell article (grArtikel) of a platform product, as ImportAdressen does
''' for customers.
''' </summary>
Public Module ImportArtikel

    ''' <summary>
    ''' Hex MD5 of the text, used as the external id of products without a stable id.
    ''' </summary>
    Public Function MD5StringHash(text As String) As String
        Using md5 As MD5 = MD5.Create()
            Return String.Concat(md5.ComputeHash(Encoding.UTF8.GetBytes(text)).Select(Function(b) b.ToString("x2")))
        End Using
    End Function

    ''' <summary>
    ''' Returns the ArtNr of the article with this external system and id (side dishes come without an
    ''' id, so an empty id is matched with the name). A new article gets the next
    ''' ArtNr, the name, category, prices and VAT rate; an existing one is left as it is.
    ''' </summary>
    Public Function ImportArtikel(ExtSystem As String, ExternalId As String, Bezeichnung As String, Kategorie As String,
                                  PreisNetto As Decimal, PreisBrutto As Decimal, MWSTSatz As Decimal,
                                  EAN As String, Einheit As String, Lagerartikel As Boolean, ProduktAktivOnline As Boolean,
                                  Beschreibung As String, PreisAktualisieren As Boolean, Gesperrt As Boolean) As Integer
        Using cmd As New MySqlCommand("select ArtNr from grArtikel where ExternesSystem = @System and ExterneID = @ExterneID and (ExterneID <> '' or Bezeichnung = @Bezeichnung)")
            cmd.Parameters.AddWithValue("System", ExtSystem)
            cmd.Parameters.AddWithValue("ExterneID", ExternalId)
            cmd.Parameters.AddWithValue("Bezeichnung", Bezeichnung)
            Dim artNr = FunctionsVars.FirstRow(cmd)
            If Not FunctionsDB.IsNull(artNr) Then Return CInt(artNr)
        End Using

        Dim neueArtNr As Integer = intrasell.vars.NextId("grArtikel", "ArtNr", "", True)
        ModuleLog.WriteLog(String.Format("Neuer Artikel {0} {1} von {2}", neueArtNr, Bezeichnung, ExtSystem))
        Using cmd As New MySqlCommand("insert into grArtikel (ArtNr, Bezeichnung, Kategorie, ExternesSystem, ExterneID, MWST, PreisATS, PreisATS_Brutto, ProduktAktivOnline) " &
                                      "values (@ArtNr, @Bezeichnung, @Kategorie, @System, @ExterneID, @MWST, @PreisATS, @PreisATS_Brutto, @ProduktAktivOnline)")
            cmd.Parameters.AddWithValue("ArtNr", neueArtNr)
            cmd.Parameters.AddWithValue("Bezeichnung", Bezeichnung)
            cmd.Parameters.AddWithValue("Kategorie", Kategorie)
            cmd.Parameters.AddWithValue("System", ExtSystem)
            cmd.Parameters.AddWithValue("ExterneID", ExternalId)
            cmd.Parameters.AddWithValue("MWST", MWSTSatz)
            cmd.Parameters.AddWithValue("PreisATS", PreisNetto)
            cmd.Parameters.AddWithValue("PreisATS_Brutto", PreisBrutto)
            cmd.Parameters.AddWithValue("ProduktAktivOnline", ProduktAktivOnline)
            FunctionsVars.FirstRow(cmd)
        End Using
        Return neueArtNr
    End Function
End Module
