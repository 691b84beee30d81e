Imports System.Data.Common
Imports Orm.Data
''' <summary>
''' Holds the import and query logic for one supply: a .PRM parameter file plus any .TIT, .FAB, .TER
''' and .SOG files whose names start with the same prefix. EseguiImport rebuilds the field layouts,
''' reserves one IDImport, and writes every line of every file as a row tagged with that id in
''' fIDImport. If any step fails, EliminaFlusso deletes all rows for the id. The layout lists are
''' instance state. The Shared search, lookup and delete helpers do not use them.
''' </summary>
Public Class Catasto
    ''' <summary>
    ''' Values of the TipoRecord field (index 5 of a pipe-separated .TER line). ImportTerreni
    ''' compares that field against these members to choose the layout list and the target table, so
    ''' each value must keep matching its layout.
    ''' </summary>
    Public Enum TerreniTipoRecord
        Dati = 1
        Deduzioni = 2
        Riserve = 3
        Porzioni = 4
    End Enum
    ''' <summary>
    ''' Same role as TerreniTipoRecord, but for .FAB lines in ImportFabbricati. The numbering
    ''' follows the record-type codes in the file and not the order of the layout lists below, so
    ''' UtilitaComuni is 4 and RecordRiserve is 5.
    ''' </summary>
    Public Enum FabbricatiTipoRecord
        Dati = 1
        Identificativi = 2
        Indirizzi = 3
        UtilitaComuni = 4
        RecordRiserve = 5
    End Enum
    ''' <summary>
    ''' Outcome of ControllaFile. That method returns Ok, Importato or FileNonImportabile.
    ''' </summary>
    Public Enum StatoControllo
        Ok = 0
        Importato = 1
        FileNonImportabile = 2
        FileMancanti = 3
    End Enum

    'Delegati   --------------------------------------
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal fileNameParteIniziale As String, ByVal path As String)
    ''' <summary>
    ''' Raised by EseguiImport once at the start and then once per line read by each Import method.
    ''' The path argument is the folder name (DirectoryInfo.Name) rather than a full path, and it is
    ''' empty for the starting message. A handler runs synchronously on the importing thread for
    ''' every line, so slow handlers slow the whole import.
    ''' </summary>
    Public Event MessaggioImport As MessaggioImportDelegato

#Region "Tracciato Record File Catasto"
    'Costanti di importazione del file catasto  ---------------------------------------------
    ' Read from the settings (Password.Catasto), not written into the program.
    Public Shared ReadOnly Property PasswordDB As String
        Get
            ' Looked up anew on each access from the license manager's product settings for the
            ' Catasto product type. Nothing is cached here.
            Return LicenseManager.ProductSettings.Current.GetProductInfo(LicenseManager.ProductInfo.ProductType.Catasto).DatabasePassword
        End Get
    End Property
    ''' <summary>
    ''' Values of field index 3 (TipoSoggetto) of a .SOG line. ImportSoggetti uses them to send the
    ''' line to the SoggettiPF or SoggettiPG layout.
    ''' </summary>
    Private Const TIPO_SOGGETTO_PERSONA_FISICA As String = "P"
    Private Const TIPO_SOGGETTO_PERSONA_GIURIDICA As String = "G"

    ''' <summary>
    ''' Each record kind has three members: a field layout list, the table it fills, and that
    ''' table's id column. The Import methods pass the id column and table name to
    ''' DBCatasto.ProssimoID and then put the id column first in every INSERT. The lists are created
    ''' empty here and only filled by InizializzaTracciato.
    ''' </summary>
    Private Tracciato_FabbricatiDati As New List(Of CatastoInfoField)
    Private Const Tracciato_FabbricatiDati_NOME_TABELLA As String = "CAT_FabbricatiDati"
    Private Const Tracciato_FabbricatiDati_ID_TABELLA As String = "IDFabbricatoDati"
    Private Tracciato_FabbricatiIdentificativi As New List(Of CatastoInfoField)
    Private Const Tracciato_FabbricatiIdentificativi_NOME_TABELLA As String = "CAT_FabbricatiIdentificativi"
    Private Const Tracciato_FabbricatiIdentificativi_ID_TABELLA As String = "IDFabbricatoIdentificativo"
    Private Tracciato_FabbricatiIndirizzi As New List(Of CatastoInfoField)
    Private Const Tracciato_FabbricatiIndirizzi_NOME_TABELLA As String = "CAT_FabbricatiIndirizzi"
    Private Const Tracciato_FabbricatiIndirizzi_ID_TABELLA As String = "IDFabbricatoIndirizzo"
    Private Tracciato_FabbricatiUtilitaComuni As New List(Of CatastoInfoField)
    Private Const Tracciato_FabbricatiUtilitaComuni_NOME_TABELLA As String = "CAT_FabbricatiUtilitaComuni"
    Private Const Tracciato_FabbricatiUtilitaComuni_ID_TABELLA As String = "IDFabbricatoUtilitaComune"
    Private Tracciato_FabbricatiRecordRiserve As New List(Of CatastoInfoField)
    Private Const Tracciato_FabbricatiRecordRiserve_NOME_TABELLA As String = "CAT_FabbricatiRecordRiserve"
    Private Const Tracciato_FabbricatiRecordRiserve_ID_TABELLA As String = "IDFabbricatoRecordRiserve"

    ''' <summary>
    ''' Layouts for subjects. The .SOG TipoSoggetto field chooses between the natural-person list
    ''' (P) and the legal-person list (G).
    ''' </summary>
    Private Tracciato_SoggettiPF As New List(Of CatastoInfoField)
    Private Const Tracciato_SoggettiPF_NOME_TABELLA As String = "CAT_SoggettiPF"
    Private Const Tracciato_SoggettiPF_ID_TABELLA As String = "IDSoggettoPF"
    Private Tracciato_SoggettiPG As New List(Of CatastoInfoField)
    Private Const Tracciato_SoggettiPG_NOME_TABELLA As String = "CAT_SoggettiPG"
    Private Const Tracciato_SoggettiPG_ID_TABELLA As String = "IDSoggettoPG"

    ''' <summary>
    ''' Titolarita has a single layout, so ImportTitolarita uses it for every .TIT line without
    ''' looking at a record-type field.
    ''' </summary>
    Private Tracciato_Titolarita As New List(Of CatastoInfoField)
    Private Const Tracciato_Titolarita_NOME_TABELLA As String = "CAT_Titolarita"
    Private Const Tracciato_Titolarita_ID_TABELLA As String = "IDTitolarita"

    ''' <summary>
    ''' The four Terreni layouts. Deduzioni, Riserve and Porzioni each end in a repeated field group
    ''' that ImportTerreni expands into several rows.
    ''' </summary>
    Private Tracciato_TerrenoDati As New List(Of CatastoInfoField)
    Private Const Tracciato_TerrenoDati_NOME_TABELLA As String = "CAT_TerrenoDati"
    Private Const Tracciato_TerrenoDati_ID_TABELLA As String = "IDTerrenoDati"
    Private Tracciato_TerrenoDeduzioni As New List(Of CatastoInfoField)
    Private Const Tracciato_TerrenoDeduzioni_NOME_TABELLA As String = "CAT_TerrenoDeduzioni"
    Private Const Tracciato_TerrenoDeduzioni_ID_TABELLA As String = "IDTerrenoDeduzioni"
    Private Tracciato_TerrenoRiserve As New List(Of CatastoInfoField)
    Private Const Tracciato_TerrenoRiserve_NOME_TABELLA As String = "CAT_TerrenoRiserve"
    Private Const Tracciato_TerrenoRiserve_ID_TABELLA As String = "IDTerrenoRiserve"
    Private Tracciato_TerrenoPorzioni As New List(Of CatastoInfoField)
    Private Const Tracciato_TerrenoPorzioni_NOME_TABELLA As String = "CAT_TerrenoPorzioni"
    Private Const Tracciato_TerrenoPorzioni_ID_TABELLA As String = "IDTerrenoPorzioni"

    ''' <summary>
    ''' Replaces all twelve layout lists with new ones. Every Import method reads these lists, so
    ''' this must run before any of them. EseguiImport calls it first. Calling an Import method
    ''' directly without it leaves the lists empty, and rows then get only their id and fIDImport
    ''' columns. Each entry's name is used as-is as a column name in the generated INSERT, so a name
    ''' here must match the table column exactly.
    ''' </summary>
    Public Sub InizializzaTracciato()
        'terreni dati--------------------------------------------
        Tracciato_TerrenoDati = New List(Of CatastoInfoField)
        ' The third argument is the field's index in the line after splitting on '|'. TipoRecord
        ' sits at index 5 in the Terreni and Fabbricati layouts, which is the same index the
        ' import methods read to choose a layout.
        Tracciato_TerrenoDati.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Foglio", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Numero", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Denominatore", CatastoInfoField.Tipo.Numerico, 8, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Subalterno", CatastoInfoField.Tipo.Alfanumerico, 9, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Edificialita", CatastoInfoField.Tipo.Alfanumerico, 10, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Qualita", CatastoInfoField.Tipo.Numerico, 11, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Classe", CatastoInfoField.Tipo.Alfanumerico, 12, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Ettari", CatastoInfoField.Tipo.Numerico, 13, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Are", CatastoInfoField.Tipo.Numerico, 14, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Centiare", CatastoInfoField.Tipo.Numerico, 15, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("FlagReddito", CatastoInfoField.Tipo.Alfanumerico, 16, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("FlagPorzione", CatastoInfoField.Tipo.Alfanumerico, 17, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("FlagDeduzioni", CatastoInfoField.Tipo.Alfanumerico, 18, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("RedditoDominicaleLire", CatastoInfoField.Tipo.Numerico, 19, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("RedditoAgrarioLire", CatastoInfoField.Tipo.Numerico, 20, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("RedditoDominicaleEuro", CatastoInfoField.Tipo.Numerico, 21, 0, True))
        ' The date fields and this one carry an extra one-element array argument. CatastoInfoField
        ' receives it unchanged; this file does not read it back.
        Tracciato_TerrenoDati.Add(New CatastoInfoField("RedditoAgrarioEuro", CatastoInfoField.Tipo.Numerico, 22, 0, True, {"01010001"}))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("DataEfficacia1", CatastoInfoField.Tipo.DataGGMMAAAA, 23, 0, True, {"01010001"}))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("DataRegistrazioneAtti1", CatastoInfoField.Tipo.DataGGMMAAAA, 24, 0, True, {"01010001"}))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("TipoNota1", CatastoInfoField.Tipo.Alfanumerico, 25, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("NumeroNota1", CatastoInfoField.Tipo.Alfanumerico, 26, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("ProgressivoNota1", CatastoInfoField.Tipo.Alfanumerico, 27, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("AnnoNota1", CatastoInfoField.Tipo.Numerico, 28, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("DataEfficacia2", CatastoInfoField.Tipo.DataGGMMAAAA, 29, 0, True, {"01010001"}))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("DataRegistrazioneAtti2", CatastoInfoField.Tipo.DataGGMMAAAA, 30, 0, True, {"01010001"}))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("TipoNota2", CatastoInfoField.Tipo.Alfanumerico, 31, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("NumeroNota2", CatastoInfoField.Tipo.Alfanumerico, 32, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("ProgressivoNota2", CatastoInfoField.Tipo.Alfanumerico, 33, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("AnnoNota2", CatastoInfoField.Tipo.Numerico, 34, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Partita", CatastoInfoField.Tipo.Alfanumerico, 35, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("Annotazione", CatastoInfoField.Tipo.Alfanumerico, 36, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("IdentificativoMutazioneIniziale", CatastoInfoField.Tipo.Numerico, 37, 0, True))
        Tracciato_TerrenoDati.Add(New CatastoInfoField("IdentificativoMutazioneFinale", CatastoInfoField.Tipo.Numerico, 38, 0, True))

        'terreni deduzioni--------------------------------------------
        Tracciato_TerrenoDeduzioni = New List(Of CatastoInfoField)
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        ' The only field of this layout opens a repeated group. The Select in ImportTerreni reads
        ' InizioCampiRipetuti, NumeroCampiRipetuti and NumeroRipetizioni from this entry, and this
        ' constructor call carries 1 and 7. Each repetition found becomes its own
        ' CAT_TerrenoDeduzioni row, sharing fields 0 to 5.
        Tracciato_TerrenoDeduzioni.Add(New CatastoInfoField("SimboloDeduzione", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True, Nothing, True, True, 1, 7))
        'terreni riserve--------------------------------------------
        Tracciato_TerrenoRiserve = New List(Of CatastoInfoField)
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        ' Starts a group that spans this entry and PartitaIscrizioneRiserva after it, which is two
        ' consecutive list entries. The constructor call carries 2 and 30. ImportTerreni reads the
        ' group members as tracciatoRecord(i + k), so the members must stay directly after this
        ' entry, in file order.
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("CodiceRiserva", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True, Nothing, True, True, 2, 30))
        Tracciato_TerrenoRiserve.Add(New CatastoInfoField("PartitaIscrizioneRiserva", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        'terreni porzioni---------------------------------------
        Tracciato_TerrenoPorzioni = New List(Of CatastoInfoField)
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        ' Starts a group of six consecutive entries, from this one through PorzioneCentiare, with
        ' 6 and 20 in the constructor call. With k running 0 to 5, ImportTerreni adds these six
        ' columns to each row. The names PorzioneIndentificativo and PortzioneEttari are spelled
        ' as they are used for the column names.
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("PorzioneIndentificativo", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True, Nothing, True, True, 6, 20))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("PorzioneQualita", CatastoInfoField.Tipo.Numerico, 7, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("PorzioneClasse", CatastoInfoField.Tipo.Alfanumerico, 8, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("PortzioneEttari", CatastoInfoField.Tipo.Numerico, 9, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("PorzioneAre", CatastoInfoField.Tipo.Numerico, 10, 0, True))
        Tracciato_TerrenoPorzioni.Add(New CatastoInfoField("PorzioneCentiare", CatastoInfoField.Tipo.Numerico, 11, 0, True))

        'fabbricati dati-----------------------------------------
        Tracciato_FabbricatiDati = New List(Of CatastoInfoField)
        ' Unlike the Terreni layouts, no Fabbricati entry opens a repeated group. ImportFabbricati
        ' does not look for groups and inserts exactly one row per .FAB line.
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Zona", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Categoria", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Classe", CatastoInfoField.Tipo.Alfanumerico, 8, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Consistenza", CatastoInfoField.Tipo.Numerico, 9, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Superficie", CatastoInfoField.Tipo.Numerico, 10, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("RenditaLire", CatastoInfoField.Tipo.Numerico, 11, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("RenditaEuro", CatastoInfoField.Tipo.Numerico, 12, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Lotto", CatastoInfoField.Tipo.Alfanumerico, 13, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Edificio", CatastoInfoField.Tipo.Alfanumerico, 14, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Scala", CatastoInfoField.Tipo.Alfanumerico, 15, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Interno1", CatastoInfoField.Tipo.Alfanumerico, 16, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Interno2", CatastoInfoField.Tipo.Alfanumerico, 17, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Piano1", CatastoInfoField.Tipo.Alfanumerico, 18, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Piano2", CatastoInfoField.Tipo.Alfanumerico, 19, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Piano3", CatastoInfoField.Tipo.Alfanumerico, 20, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Piano4", CatastoInfoField.Tipo.Alfanumerico, 21, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("DataEfficacia1", CatastoInfoField.Tipo.DataGGMMAAAA, 22, 0, True, {"01010001"}))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("DataRegistrazioneAtti1", CatastoInfoField.Tipo.DataGGMMAAAA, 23, 0, True, {"01010001"}))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("TipoNota1", CatastoInfoField.Tipo.Alfanumerico, 24, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("NumeroNota1", CatastoInfoField.Tipo.Alfanumerico, 25, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("ProgressivoNota1", CatastoInfoField.Tipo.Alfanumerico, 26, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("AnnoNota1", CatastoInfoField.Tipo.Numerico, 27, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("DataEfficacia2", CatastoInfoField.Tipo.DataGGMMAAAA, 28, 0, True, {"01010001"}))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("DataRegistrazioneAtti2", CatastoInfoField.Tipo.DataGGMMAAAA, 29, 0, True, {"01010001"}))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("TipoNota2", CatastoInfoField.Tipo.Alfanumerico, 30, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("NumeroNota2", CatastoInfoField.Tipo.Alfanumerico, 31, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("ProgressivoNota2", CatastoInfoField.Tipo.Alfanumerico, 32, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("AnnoNota2", CatastoInfoField.Tipo.Numerico, 33, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Partita", CatastoInfoField.Tipo.Alfanumerico, 34, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("Annotazione", CatastoInfoField.Tipo.Alfanumerico, 35, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("IdentificativoMutazioneIniziale", CatastoInfoField.Tipo.Numerico, 36, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("IdentificativoMutazioneFinale", CatastoInfoField.Tipo.Numerico, 37, 0, True))
        Tracciato_FabbricatiDati.Add(New CatastoInfoField("ProtocolloNotifica", CatastoInfoField.Tipo.Alfanumerico, 38, 0, True))

        'fabbricati Identificativi
        Tracciato_FabbricatiIdentificativi = New List(Of CatastoInfoField)
        ' The identifying fields (SezioneUrbana, Foglio, Numero, Subalterno) come from
        ' Identificativi lines. FabbricatoRicerca filters on them and joins the other Fabbricati
        ' tables to this one.
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("SezioneUrbana", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Foglio", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Numero", CatastoInfoField.Tipo.Alfanumerico, 8, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Denominatore", CatastoInfoField.Tipo.Numerico, 9, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Subalterno", CatastoInfoField.Tipo.Alfanumerico, 10, 0, True))
        Tracciato_FabbricatiIdentificativi.Add(New CatastoInfoField("Edificialita", CatastoInfoField.Tipo.Alfanumerico, 11, 0, True))

        'fabbricati indirizzi-------------------------------------
        Tracciato_FabbricatiIndirizzi = New List(Of CatastoInfoField)
        ' Toponimo is stored as a number. FabbricatoRicerca joins it to CAT_Toponimi.CodToponimo
        ' to build the readable address.
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Toponimo", CatastoInfoField.Tipo.Numerico, 6, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Indirizzo", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Civico1", CatastoInfoField.Tipo.Alfanumerico, 8, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Civico2", CatastoInfoField.Tipo.Alfanumerico, 9, 0, True))
        Tracciato_FabbricatiIndirizzi.Add(New CatastoInfoField("Civico3", CatastoInfoField.Tipo.Alfanumerico, 10, 0, True))

        'fabbricati utilità comuni--------------------------------
        Tracciato_FabbricatiUtilitaComuni = New List(Of CatastoInfoField)
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("SezioneUrbana", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("Foglio", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("Numero", CatastoInfoField.Tipo.Alfanumerico, 8, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("Denominatore", CatastoInfoField.Tipo.Numerico, 9, 0, True))
        Tracciato_FabbricatiUtilitaComuni.Add(New CatastoInfoField("Subalterno", CatastoInfoField.Tipo.Alfanumerico, 10, 0, True))

        'fabbricati record riserve-------------------------------
        Tracciato_FabbricatiRecordRiserve = New List(Of CatastoInfoField)
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("Progressivo", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("TipoRecord", CatastoInfoField.Tipo.Numerico, 5, 0, True))
        ' Here CodiceRiserva is a plain field. Fabbricati reserve lines give one row each, while
        ' Terreni reserve lines are expanded by ImportTerreni.
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("CodiceRiserva", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_FabbricatiRecordRiserve.Add(New CatastoInfoField("PartitaIscrizioneRiserva", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))

        'titolarita-------------------------------------------
        Tracciato_Titolarita = New List(Of CatastoInfoField)
        ' In .TIT lines the subject id is at index 2 and the property id is at index 4.
        ' FabbricatoRicerca links properties to subjects through these columns, matching on
        ' fIDImport as well.
        Tracciato_Titolarita.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("IdentificativoSoggetto", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("TipoSoggetto", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("IdentificativoImmobile", CatastoInfoField.Tipo.Numerico, 4, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("TipoImmobile", CatastoInfoField.Tipo.Alfanumerico, 5, 0, True))
        ' This entry passes the longer constructor form with two False flags, counts 1 and 1, and
        ' a two-value array. CatastoInfoField interprets these. Since no other Titolarita entry
        ' uses InizioCampiRipetuti and ImportTitolarita ignores repeats anyway, the line still
        ' gives exactly one row.
        Tracciato_Titolarita.Add(New CatastoInfoField("CodiceDiritto", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True, Nothing, False, False, 1, 1, {" ", "W"}))
        Tracciato_Titolarita.Add(New CatastoInfoField("TitoloNonCodificato", CatastoInfoField.Tipo.Alfanumerico, 7, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("QuotaNumeratore", CatastoInfoField.Tipo.Numerico, 8, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("QuotaDenominatore", CatastoInfoField.Tipo.Numerico, 9, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("Regime", CatastoInfoField.Tipo.Alfanumerico, 10, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("SoggettoRiferimento", CatastoInfoField.Tipo.Numerico, 11, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("DataValidita1", CatastoInfoField.Tipo.DataGGMMAAAA, 12, 0, True, {"01010001"}))
        Tracciato_Titolarita.Add(New CatastoInfoField("TipoNota1", CatastoInfoField.Tipo.Alfanumerico, 13, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("NumeroNota1", CatastoInfoField.Tipo.Alfanumerico, 14, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("ProgressivoNota1", CatastoInfoField.Tipo.Alfanumerico, 15, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("AnnoNota1", CatastoInfoField.Tipo.Numerico, 16, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("DataRegistrazioneAtti1", CatastoInfoField.Tipo.DataGGMMAAAA, 17, 0, True, {"01010001"}))
        Tracciato_Titolarita.Add(New CatastoInfoField("Partita", CatastoInfoField.Tipo.Alfanumerico, 18, 0, True))
        ' This is the only date entry in all the layouts that is built without the extra
        ' one-element array argument.
        Tracciato_Titolarita.Add(New CatastoInfoField("DataValidita2", CatastoInfoField.Tipo.DataGGMMAAAA, 19, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("TipoNota2", CatastoInfoField.Tipo.Alfanumerico, 20, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("NumeroNota2", CatastoInfoField.Tipo.Alfanumerico, 21, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("ProgressivoNota2", CatastoInfoField.Tipo.Alfanumerico, 22, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("AnnoNota2", CatastoInfoField.Tipo.Numerico, 23, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("DataRegistrazioneAtti2", CatastoInfoField.Tipo.DataGGMMAAAA, 24, 0, True, {"01010001"}))
        Tracciato_Titolarita.Add(New CatastoInfoField("IdentificativoMutazioneIniziale", CatastoInfoField.Tipo.Numerico, 25, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("IdentificativoMutazioneFinale", CatastoInfoField.Tipo.Numerico, 26, 0, True))
        Tracciato_Titolarita.Add(New CatastoInfoField("IdentificativoTitolarita", CatastoInfoField.Tipo.Numerico, 27, 0, True))

        'Soggetti PF--------------------------------------------
        Tracciato_SoggettiPF = New List(Of CatastoInfoField)
        Tracciato_SoggettiPF.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("IdentificativoSoggetto", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("TipoSoggetto", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("Cognome", CatastoInfoField.Tipo.Alfanumerico, 4, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("Nome", CatastoInfoField.Tipo.Alfanumerico, 5, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("Sesso", CatastoInfoField.Tipo.Alfanumerico, 6, 0, True))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("DataNascita", CatastoInfoField.Tipo.DataGGMMAAAA, 7, 0, True, {"01010001"}))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("LuogoNascita", CatastoInfoField.Tipo.Alfanumerico, 8, 0, True))
        ' The two CodiceFiscale entries are the only ones in any layout whose fifth argument is
        ' False. CatastoInfoField handles that flag when it formats the value.
        Tracciato_SoggettiPF.Add(New CatastoInfoField("CodiceFiscale", CatastoInfoField.Tipo.Alfanumerico, 9, 0, False))
        Tracciato_SoggettiPF.Add(New CatastoInfoField("IndicazioniSupplementari", CatastoInfoField.Tipo.Alfanumerico, 10, 0, True))

        'Soggetti PG---------------------------
        Tracciato_SoggettiPG = New List(Of CatastoInfoField)
        ' The legal-person layout is shorter than the natural-person one. It has the same first
        ' four fields and ends with CodiceFiscale at index 6, which FabbricatoRicerca reads from
        ' CAT_SoggettiPG.
        Tracciato_SoggettiPG.Add(New CatastoInfoField("CodiceAmministrativo", CatastoInfoField.Tipo.Alfanumerico, 0, 0, True))
        Tracciato_SoggettiPG.Add(New CatastoInfoField("Sezione", CatastoInfoField.Tipo.Alfanumerico, 1, 0, True))
        Tracciato_SoggettiPG.Add(New CatastoInfoField("IdentificativoSoggetto", CatastoInfoField.Tipo.Numerico, 2, 0, True))
        Tracciato_SoggettiPG.Add(New CatastoInfoField("TipoSoggetto", CatastoInfoField.Tipo.Alfanumerico, 3, 0, True))
        Tracciato_SoggettiPG.Add(New CatastoInfoField("Denominazione", CatastoInfoField.Tipo.Alfanumerico, 4, 0, True))
        Tracciato_SoggettiPG.Add(New CatastoInfoField("Sede", CatastoInfoField.Tipo.Alfanumerico, 5, 0, True))
        Tracciato_SoggettiPG.Add(New CatastoInfoField("CodiceFiscale", CatastoInfoField.Tipo.Alfanumerico, 6, 0, False))

    End Sub
#End Region

    ''' <summary>
    ''' Lists stored supplies from CAT_ImportParametri. colonneElenco and colonneOrdinamento are
    ''' placed into the SQL text verbatim, so they must be valid column lists. An empty filter or
    ''' ordering (after Trim) leaves that clause out. The filter is wrapped in % so it matches
    ''' anywhere in TipologiaEstrazione, e.g. "ABC" becomes LIKE '%ABC%'. The untrimmed filter text
    ''' is what gets wrapped.
    ''' </summary>
    Public Shared Function RicercaRiepilogoFlussi(ByVal colonneElenco As String, ByVal colonneOrdinamento As String, ByVal filtroTipologiaEstrazione As String) As DataTable
        Dim dt As New DataTable
        Dim Sql As String

        Sql = "  SELECT " & colonneElenco
        Sql &= " FROM CAT_ImportParametri "
        ' WHERE 1=1 lets each optional condition be appended as " AND ..." without checking
        ' whether it is the first.
        Sql &= " WHERE 1=1 "
        If filtroTipologiaEstrazione.Trim <> "" Then
            Sql &= " AND TipologiaEstrazione LIKE " & DBCatasto.fStr("%" & filtroTipologiaEstrazione & "%")
        End If
        If colonneOrdinamento.Trim <> "" Then
            Sql &= " ORDER BY " & colonneOrdinamento
        End If
        ' ExecQry fills the DataTable created above, which is then returned. It is never Nothing,
        ' though it may be empty.
        DBCatasto.ExecQry(Sql, dt)

        Return dt
    End Function
    ''' <summary>
    ''' Removes one supply completely: the rows tagged with fIDImport in all twelve tables filled by
    ''' the Import methods, then its CAT_ImportParametri row. EseguiImport calls it to undo a failed
    ''' import, so any new table the import starts filling must also get a delete here. Deleting an
    ''' id with no rows just runs twelve deletes that match nothing.
    ''' </summary>
    Public Shared Sub EliminaFlusso(ByVal idImport As String)

        DBCatasto.ExecQry("DELETE FROM CAT_FabbricatiDati WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_FabbricatiIdentificativi WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_FabbricatiIndirizzi WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_FabbricatiRecordRiserve WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_FabbricatiUtilitaComuni WHERE fIDImport=" & DBCatasto.fNum(idImport))

        DBCatasto.ExecQry("DELETE FROM CAT_TerrenoDati WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_TerrenoDeduzioni WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_TerrenoPorzioni WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_TerrenoRiserve WHERE fIDImport=" & DBCatasto.fNum(idImport))

        DBCatasto.ExecQry("DELETE FROM CAT_SoggettiPF WHERE fIDImport=" & DBCatasto.fNum(idImport))
        DBCatasto.ExecQry("DELETE FROM CAT_SoggettiPG WHERE fIDImport=" & DBCatasto.fNum(idImport))

        DBCatasto.ExecQry("DELETE FROM CAT_Titolarita WHERE fIDImport=" & DBCatasto.fNum(idImport))

        ' The parameter row is removed last. The detail tables are keyed to it only through
        ' fIDImport, and this removes the id from the RicercaRiepilogoFlussi list.
        DBCatasto.ExecQry("DELETE FROM CAT_ImportParametri WHERE IDImport=" & DBCatasto.fNum(idImport))

    End Sub

    ''' <summary>
    ''' Ritorna da un array di file di importazione i soli nomi distinti
    ''' </summary>
    ''' <param name="elencoFileNameParteIniziale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NomiFileImportDistinti(ByVal elencoFileNameParteIniziale As String()) As String()
        ' Reduces a list of file paths to the distinct name prefixes that identify supplies. Each
        ' path is cut to its file name, then to the text before the first '_', or before the first
        ' '.' when there is no '_'. For example "C:\in\ABC12_1.TER", "C:\in\ABC12_2.FAB" and
        ' "C:\in\XY.PRM" give {"ABC12", "XY"}.
        Dim newList As New List(Of String)
        Dim indice As Integer
        Dim path As String

        For Each pathfile As String In elencoFileNameParteIniziale

            path = IO.Path.GetFileName(pathfile)
            ' A name with neither '_' nor '.' gives index -1, and Substring(0, -1) then throws. A
            ' leading '_' gives index 0 and an empty prefix.
            If path.Contains("_") Then
                indice = path.IndexOf("_")
            Else
                indice = path.IndexOf(".")
            End If

            ' Fn.ListaRicerca keeps duplicates out, so each prefix is returned once, in order of
            ' first appearance.
            If Not Fn.ListaRicerca(newList, path.Substring(0, indice)) Then
                newList.Add(path.Substring(0, indice))
            End If
        Next
        Return newList.ToArray

    End Function
    ''' <summary>
    ''' Per il momento controlla solo se il file è già stato caricato
    ''' </summary>
    ''' <param name="fileNameIniziale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ControllaFile(ByRef IDImport As String, ByVal fileNameIniziale As String, ByVal path As String) As StatoControllo
        ' Maps the result of ControllaFileNonImportato to a StatoControllo. When the supply
        ' already exists, IDImport comes back holding its stored id (set ByRef inside the call),
        ' so the caller can show it or pass it to EliminaFlusso. Any exception becomes
        ' FileNonImportabile, with no error detail. That covers a missing .PRM (files(0) fails),
        ' more than one .PRM, an unreadable file or a query error.
        Dim res As StatoControllo
        Try

            If Not ControllaFileNonImportato(fileNameIniziale, path, IDImport) Then
                res = StatoControllo.Importato
            Else
                res = StatoControllo.Ok
            End If

        Catch ex As Exception
            res = StatoControllo.FileNonImportabile
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Searches buildings by owner tax code and by identifiers. The same SELECT is built twice and
    ''' combined with UNION: once reaching owners through CAT_SoggettiPF and once through
    ''' CAT_SoggettiPG. A tax code given as filtrocf or filtropiva is therefore matched against both
    ''' subject tables. Every join repeats the fIDImport match, so a building is only linked to data
    ''' from its own supply. Building rows come out once per linked owner, because the joins go
    ''' through CAT_Titolarita.
    ''' </summary>
    Public Shared Function FabbricatoRicerca(ByVal filtrocf As String, ByVal filtropiva As String, ByVal filtroSezione As String, ByVal filtroFoglio As String, ByVal filtroNumero As String, ByVal filtroSubalterno As String)
        Dim dt As DataTable = Nothing
        Dim Sql As String

        ' The Data column is DataSelezione when it is set and DataElaborazione otherwise, turned
        ' into text through fCnStr. Because CAT_ImportParametri is joined through the subject
        ' table, Data is null for rows with no matching subject.
        Sql = "  SELECT CAT_FabbricatiIdentificativi.fIDImport," & DB.IIf("DataSelezione IS NULL", DB.fCnStr(DB.fDateR("DataElaborazione")), DB.fCnStr(DB.fDateR("DataSelezione"))) & " AS Data,CAT_FabbricatiIdentificativi.IdentificativoImmobile,CAT_FabbricatiIdentificativi.SezioneUrbana,CAT_FabbricatiIdentificativi.Foglio,CAT_FabbricatiIdentificativi.Numero,CAT_FabbricatiIdentificativi.Subalterno," & DBCatasto.Concat("CAT_Toponimi.DescrizioneToponimo", "' '", "CAT_FabbricatiIndirizzi.Indirizzo", "' '", "CAT_FabbricatiIndirizzi.Civico1") & " AS IndirizImmobile,Categoria,Classe,Consistenza,Superficie,RenditaLire,RenditaEuro,Annotazione,CAT_SoggettiPF.CodiceFiscale AS CF "
        Sql &= " FROM  (((((CAT_FabbricatiIdentificativi "
        Sql &= "        LEFT JOIN  CAT_FabbricatiDati  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiDati.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiDati.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_FabbricatiIndirizzi  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiIndirizzi.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiIndirizzi.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_Toponimi ON CAT_FabbricatiIndirizzi.Toponimo=CAT_Toponimi.CodToponimo) "
        Sql &= "        LEFT JOIN  CAT_Titolarita ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_Titolarita.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_Titolarita.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_SoggettiPF ON CAT_Titolarita.IdentificativoSoggetto = CAT_SoggettiPF.IdentificativoSoggetto AND CAT_Titolarita.fIDImport = CAT_SoggettiPF.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_ImportParametri ON CAT_SoggettiPF.fIDImport = CAT_ImportParametri.IDImport "
        Sql &= " WHERE 1=1 "
        ' With both filters set, the condition is CodiceFiscale IN (cf, piva). With only one set,
        ' the list has that single value, and the IIf below adds the comma only when filtrocf is
        ' present. Filtering on a column of the left-joined subject table drops the rows that have
        ' no owner.
        If filtropiva.Trim <> "" Or filtrocf.Trim <> "" Then
            Sql &= " AND CAT_SoggettiPF.CodiceFiscale IN ("
            If filtrocf.Trim <> "" Then
                Sql &= DBTarsu.fStr(filtrocf)
            End If
            If filtropiva.Trim <> "" Then
                Sql &= IIf(filtrocf.Trim <> "", ",", "") & DBTarsu.fStr(filtropiva)
            End If
            Sql &= " )"
        End If
        ' These filters reach the identifier columns by their bare names. Each compares for
        ' equality, with no LIKE.
        If filtroSezione.Trim <> "" Then
            Sql &= " AND SezioneUrbana=" & DBCatasto.fStr(filtroSezione)
        End If
        If filtroFoglio.Trim <> "" Then
            Sql &= " AND Foglio=" & DBCatasto.fStr(filtroFoglio)
        End If
        If filtroNumero.Trim <> "" Then
            Sql &= " AND Numero=" & DBCatasto.fStr(filtroNumero)
        End If
        If filtroSubalterno.Trim <> "" Then
            Sql &= " AND Subalterno=" & DBCatasto.fStr(filtroSubalterno)
        End If
        ' UNION also removes identical rows, for example the same building returned by both halves
        ' with a null CF when no filter is given.
        Sql &= " UNION "
        Sql &= "  SELECT CAT_FabbricatiIdentificativi.fIDImport," & DB.IIf("DataSelezione IS NULL", DB.fCnStr(DB.fDateR("DataElaborazione")), DB.fCnStr(DB.fDateR("DataSelezione"))) & " AS Data,CAT_FabbricatiIdentificativi.IdentificativoImmobile,CAT_FabbricatiIdentificativi.SezioneUrbana,CAT_FabbricatiIdentificativi.Foglio,CAT_FabbricatiIdentificativi.Numero,CAT_FabbricatiIdentificativi.Subalterno," & DBCatasto.Concat("CAT_Toponimi.DescrizioneToponimo", "' '", "CAT_FabbricatiIndirizzi.Indirizzo", "' '", "CAT_FabbricatiIndirizzi.Civico1") & " AS IndirizImmobile,Categoria,Classe,Consistenza,Superficie,RenditaLire,RenditaEuro,Annotazione,CAT_SoggettiPG.CodiceFiscale AS CF "
        Sql &= " FROM  (((((CAT_FabbricatiIdentificativi "
        Sql &= "        LEFT JOIN  CAT_FabbricatiDati  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiDati.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiDati.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_FabbricatiIndirizzi  ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_FabbricatiIndirizzi.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_FabbricatiIndirizzi.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_Toponimi ON CAT_FabbricatiIndirizzi.Toponimo=CAT_Toponimi.CodToponimo) "
        Sql &= "        LEFT JOIN  CAT_Titolarita ON CAT_FabbricatiIdentificativi.IdentificativoImmobile=CAT_Titolarita.IdentificativoImmobile AND CAT_FabbricatiIdentificativi.fIDImport=CAT_Titolarita.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_SoggettiPG ON CAT_Titolarita.IdentificativoSoggetto = CAT_SoggettiPG.IdentificativoSoggetto AND CAT_Titolarita.fIDImport = CAT_SoggettiPG.fIDImport) "
        Sql &= "        LEFT JOIN  CAT_ImportParametri ON CAT_SoggettiPG.fIDImport = CAT_ImportParametri.IDImport "
        Sql &= " WHERE 1=1 "
        ' This half repeats the filters of the first one against CAT_SoggettiPG. A change to one
        ' half must be mirrored in the other, or the two column lists and conditions stop lining
        ' up.
        If filtropiva.Trim <> "" Or filtrocf.Trim <> "" Then
            Sql &= " AND CAT_SoggettiPG.CodiceFiscale IN ("
            If filtrocf.Trim <> "" Then
                Sql &= DBTarsu.fStr(filtrocf)
            End If
            If filtropiva.Trim <> "" Then
                Sql &= IIf(filtrocf.Trim <> "", ",", "") & DBTarsu.fStr(filtropiva)
            End If
            Sql &= " )"
        End If
        If filtroSezione.Trim <> "" Then
            Sql &= " AND SezioneUrbana=" & DBCatasto.fStr(filtroSezione)
        End If
        If filtroFoglio.Trim <> "" Then
            Sql &= " AND Foglio=" & DBCatasto.fStr(filtroFoglio)
        End If
        If filtroNumero.Trim <> "" Then
            Sql &= " AND Numero=" & DBCatasto.fStr(filtroNumero)
        End If
        If filtroSubalterno.Trim <> "" Then
            Sql &= " AND Subalterno=" & DBCatasto.fStr(filtroSubalterno)
        End If
        ' Ordinals refer to the SELECT list: 2 is Data (newest first), then 4 SezioneUrbana, 5
        ' Foglio, 6 Numero, 7 Subalterno. Adding or moving a column before Subalterno changes
        ' which columns sort.
        Sql &= " ORDER BY 2 DESC,4,5,6,7"

        DBCatasto.ExecQry(Sql, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Returns the land-quality lookup as CodQualita plus a display text "code - description",
    ''' sorted by description rather than by code.
    ''' </summary>
    Public Shared Function OttieniTerreniQualità()

        Dim dt As DataTable = Nothing
        Dim Sql As String

        Sql = "  SELECT CodQualita,"
        Sql &= DBCatasto.Concat(DBCatasto.fCnStr("CodQualita"), "' - '", "DescrizioneQualita") & " AS DescQualita"
        Sql &= " FROM CAT_QualitaTerreni"
        Sql &= " ORDER BY DescrizioneQualita"

        DBCatasto.ExecQry(Sql, dt)
        Return dt

    End Function

    ''' <summary>
    ''' Returns building categories as ID plus "ID - Descrizione". A non-empty filter keeps IDs
    ''' containing the text anywhere, e.g. "A" matches any ID with an A in it.
    ''' escludiCategorieGenerali keeps only IDs exactly three characters long.
    ''' </summary>
    Public Shared Function OttieniFabbricatiCategorie(ByVal filtroCategoria As String, Optional ByVal escludiCategorieGenerali As Boolean = False)
        Dim dt As New DataTable
        Dim Sql As String

        Sql = "  SELECT ID, "
        Sql &= DB.Concat("ID", "' - '", "Descrizione") & " AS DescCategoria"
        Sql &= " FROM CAT_FabbricatiCategorie"
        Sql &= " WHERE 1=1 "
        If filtroCategoria.Trim <> "" Then
            Sql &= " AND ID LIKE " & DB.fStr("%" & filtroCategoria & "%")
        End If
        If escludiCategorieGenerali Then
            Sql &= " AND LEN(ID)=3 "
        End If
        Sql &= " ORDER BY ID"

        DBCatasto.ExecQry(Sql, dt)
        Return dt
    End Function

    ''' <summary>
    ''' Ora la controlla solo se ha già il prm non importato un qualcosa da importare...
    ''' </summary>
    ''' <param name="fileNameIniziale"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ControllaFileNonImportato(ByVal fileNameParteIniziale As String, ByVal path As String, ByRef IDImport As String) As Boolean
        ' Returns True when the supply described by the .PRM file has no matching
        ' CAT_ImportParametri row yet, and False otherwise. On False, IDImport receives the stored
        ' id. A row matches only if it agrees on every recognised parameter line present in the
        ' file.
        Dim Sql As String
        Dim dt As DataTable = Nothing
        Dim dir As New IO.DirectoryInfo(path)
        Dim files As IO.FileInfo()

        ' The pattern is prefix*.PRM. Two matches throw, and zero matches make files(0) throw, so
        ' ControllaFile reports both as FileNonImportabile.
        files = dir.GetFiles(fileNameParteIniziale & "*.PRM")

        If files.Length > 1 Then
            Throw New Exception("Sono presenti più di un file PRM per la stessa fornitura")
        End If

        Dim file As New IO.StreamReader(files(0).FullName)
        Sql = "  SELECT IDImport FROM CAT_ImportParametri WHERE 1=1 "
        Dim riga As String

        While Not file.EndOfStream

            riga = file.ReadLine

            ' Each line is split on ':' and element 1 is the value. A value that itself contains
            ' ':' is cut at that colon, and a recognised key with no colon makes prmInfo(1) throw.
            ' Lines with other keys add nothing.
            Dim prmInfo As String() = riga.Split(":"c)
            Select Case prmInfo.First.Trim
                Case "Comune richiesto"
                    Sql &= " AND ComuneRichiesta=" & DBCatasto.fStr(prmInfo(1).Trim)
                Case "Data richiesta"
                    ' Dates are compared through fDateCmp, while ImportParametri stores them
                    ' through fDate. The two helpers must stay consistent for an earlier import to
                    ' be found.
                    Sql &= " AND DataRichiesta=" & DBCatasto.fDateCmp(prmInfo(1).Trim)
                Case "Data elaborazione"
                    Sql &= " AND DataElaborazione=" & DBCatasto.fDateCmp(prmInfo(1).Trim)
                Case "Tipologia di estrazione"
                    Sql &= " AND TipologiaEstrazione=" & DBCatasto.fStr(prmInfo(1).Trim)
                Case "Date registrazione"
                    Sql &= " AND DateRegistrazione=" & DBCatasto.fStr(prmInfo(1).Trim)
                Case "Numero record"
                    ' Data selezione is stored by ImportParametri but is not one of the conditions
                    ' here, so two supplies differing only in that value count as the same. If no
                    ' key is recognised, only WHERE 1=1 remains, and any existing row counts as a
                    ' match.
                    Sql &= " AND NumeroRecord=" & DBCatasto.fNum(prmInfo(1).Trim)
            End Select
        End While
        DBCatasto.ExecQry(Sql, dt)
        If dt.Rows.Count > 0 Then
            ' Only the first matching row is used when several exist.
            IDImport = dt.Rows(0).Item(0).ToString
            Return False
        Else
            Return True
        End If
    End Function
    Public Sub EseguiImport(ByVal path As String, ByVal nomeFileIniziale As String)
        ' Runs a full import of the supply with prefix nomeFileIniziale in folder path. The new
        ' IDImport is taken from DBCatasto.ProssimoID before the Try, so a failure there is not
        ' followed by a cleanup call.
        Dim ProssimoID As String
        Dim dir As IO.DirectoryInfo
        Dim files As IO.FileInfo()
        Dim conn As DbConnection
        ' The layouts are rebuilt first because every Import method below reads them.
        InizializzaTracciato()

        conn = DBCatasto.OttieniConnesione
        ' This id goes into CAT_ImportParametri.IDImport and into fIDImport of every detail row.
        ' EliminaFlusso removes the supply by the same value.
        ProssimoID = DBCatasto.ProssimoID("IDImport", "CAT_ImportParametri", conn)

        Try

            RaiseEvent MessaggioImport("Inizializzazione import in corso", nomeFileIniziale, "")

            dir = New IO.DirectoryInfo(path)
            files = dir.GetFiles(nomeFileIniziale & "*.*")

            'importazione file prm
            ImportParametri(dir, nomeFileIniziale, ProssimoID, conn)
            ImportTitolarita(dir, nomeFileIniziale, ProssimoID, conn)
            ImportFabbricati(dir, nomeFileIniziale, ProssimoID, conn)
            ImportTerreni(dir, nomeFileIniziale, ProssimoID, conn)
            ImportSoggetti(dir, nomeFileIniziale, ProssimoID, conn)


        Catch ex As Exception
            ' Any failure, including one partway through a file, deletes every row already written
            ' under this id, including the parameter row, before the exception is passed on. A
            ' partial supply is therefore not left in the database.
            EliminaFlusso(ProssimoID) ' in caso di errore annullo l'importazione del flusso

            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Turns the .PRM file into one CAT_ImportParametri row. The column list and the VALUES list
    ''' are built side by side, so the n-th recognised line supplies both the n-th column and the
    ''' n-th value. For example "Comune richiesto: X" and "Numero record: 10" give
    ''' (IDImport,ComuneRichiesta,NumeroRecord) VALUES (id,'X',10), with quoting done by fStr and
    ''' fNum.
    ''' </summary>
    Public Sub ImportParametri(ByVal path As IO.DirectoryInfo, ByVal nomeFile As String, ByVal IDImport As String, ByVal conn As DbConnection)
        Dim file As IO.StreamReader
        Dim files As IO.FileInfo()
        Dim riga As String
        Dim fieldName As String
        Dim fieldValue As String

        files = path.GetFiles(nomeFile & "*.PRM")
        ' Same rule as ControllaFileNonImportato: more than one .PRM throws, and none makes
        ' files(0) throw.
        If files.Length > 1 Then
            Throw New Exception("Sono presenti più di un file PRM per la stessa fornitura")
        End If
        file = New IO.StreamReader(files(0).FullName)
        fieldName = "  INSERT INTO CAT_ImportParametri(IDImport "
        fieldValue = " VALUES ( " & DBCatasto.fNum(IDImport)
        While Not file.EndOfStream
            riga = file.ReadLine
            Dim prmInfo As String() = riga.Split(":"c)
            ' Unknown keys are skipped. A key that appears twice adds its column twice, and the
            ' INSERT then fails. The split on ':' keeps only the text up to a second colon.
            Select Case prmInfo.First.Trim
                Case "Comune richiesto"
                    fieldName &= ",ComuneRichiesta"
                    fieldValue &= "," & DBCatasto.fStr(prmInfo(1).Trim)
                Case "Data richiesta"
                    fieldName &= ",DataRichiesta"
                    fieldValue &= "," & DBCatasto.fDate(prmInfo(1).Trim)
                Case "Data elaborazione"
                    fieldName &= ",DataElaborazione"
                    fieldValue &= "," & DBCatasto.fDate(prmInfo(1).Trim)
                Case "Tipologia di estrazione"
                    fieldName &= ",TipologiaEstrazione"
                    fieldValue &= "," & DBCatasto.fStr(prmInfo(1).Trim)
                Case "Date registrazione"
                    fieldName &= ",DateRegistrazione"
                    fieldValue &= "," & DBCatasto.fStr(prmInfo(1).Trim)
                Case "Numero record"
                    fieldName &= ",NumeroRecord"
                    fieldValue &= "," & DBCatasto.fNum(prmInfo(1).Trim)
                Case "Data selezione"
                    fieldName &= ",DataSelezione"
                    fieldValue &= "," & DBCatasto.fDate(prmInfo(1).Trim)
            End Select
        End While
        fieldName &= ")"
        fieldValue &= ")"

        ' Runs on the connection shared by the whole import. Only the Import methods use conn.
        ' EliminaFlusso runs its deletes through the overload without it.
        DBCatasto.ExecQry(fieldName & fieldValue, conn)
    End Sub

    ''' <summary>
    ''' Imports every prefix*.TER file. Each line is split on '|' and its TipoRecord (index 5)
    ''' chooses one of the four Terreni layouts. A Dati line gives one row. A line whose layout has
    ''' a repeated group gives one row per repetition, each with the same leading fields. Row ids
    ''' come from DBCatasto.ProssimoID on conn just before each INSERT.
    ''' </summary>
    Public Sub ImportTerreni(ByVal path As IO.DirectoryInfo, ByVal nomeFile As String, ByVal IDImport As String, ByVal conn As DbConnection)
        Dim file As IO.StreamReader
        Dim files As IO.FileInfo()
        Dim riga As String
        Dim fieldName As String
        Dim fieldValue As String
        Dim Sql As String = String.Empty
        Dim insertCampi As String
        Dim insertValori As String
        Dim tracciatoRecord As List(Of CatastoInfoField) = Nothing
        Dim nomeCampoId As String = String.Empty
        Dim nomeTabella As String = String.Empty
        Dim trovato As Boolean
        Dim fieldNames As String
        Dim fieldValues As String
        Dim i As Integer
        Dim totaleRighe As Integer
        Dim contatoreRighe As Integer

        files = path.GetFiles(nomeFile & "*.TER")
        For Each fi As IO.FileInfo In files

            'recupero del numero totale di righe
            totaleRighe = Fn.FileOttieniNumeroRighe(fi.FullName)

            file = New IO.StreamReader(fi.FullName)
            contatoreRighe = 0
            While Not file.EndOfStream

                Try
                    contatoreRighe += 1
                    RaiseEvent MessaggioImport("Import file Terreno: riga " & contatoreRighe.ToString & " di " & totaleRighe, nomeFile, path.Name)
                    riga = file.ReadLine
                    ' The string field is compared with the enum values. A value matching no case
                    ' leaves the layout, table and id column of the previous line in place. On the
                    ' first line of the first file, tracciatoRecord is still Nothing, and the loop
                    ' below throws, which the Catch reports with the line number.
                    Select Case riga.Split("|"c)(5)
                        Case TerreniTipoRecord.Dati
                            tracciatoRecord = Tracciato_TerrenoDati
                            nomeCampoId = Tracciato_TerrenoDati_ID_TABELLA
                            nomeTabella = Tracciato_TerrenoDati_NOME_TABELLA
                        Case TerreniTipoRecord.Deduzioni
                            tracciatoRecord = Tracciato_TerrenoDeduzioni
                            nomeCampoId = Tracciato_TerrenoDeduzioni_ID_TABELLA
                            nomeTabella = Tracciato_TerrenoDeduzioni_NOME_TABELLA
                        Case TerreniTipoRecord.Riserve
                            tracciatoRecord = Tracciato_TerrenoRiserve
                            nomeCampoId = Tracciato_TerrenoRiserve_ID_TABELLA
                            nomeTabella = Tracciato_TerrenoRiserve_NOME_TABELLA
                        Case TerreniTipoRecord.Porzioni
                            tracciatoRecord = Tracciato_TerrenoPorzioni
                            nomeCampoId = Tracciato_TerrenoPorzioni_ID_TABELLA
                            nomeTabella = Tracciato_TerrenoPorzioni_NOME_TABELLA
                    End Select
                    ' trovato tells the code after the loop whether the rows were already written
                    ' by the repeated-group branch.
                    trovato = False
                    fieldName = ""
                    fieldValue = ""

                    For i = 0 To tracciatoRecord.Count - 1
                        ' Ordinary fields are added to fieldName and fieldValue, the common prefix
                        ' shared by every row of this line. Each piece starts with a comma because
                        ' the INSERT heads below end right after fIDImport.
                        If Not tracciatoRecord(i).InizioCampiRipetuti Then
                            'campo normale
                            fieldName &= "," & tracciatoRecord(i).Nome
                            fieldValue &= "," & tracciatoRecord(i).OttieniValorePosizionaleDB(riga)
                        Else
                            'campo ripetuto

                            For j = 0 To tracciatoRecord(i).NumeroRipetizioni - 1
                                fieldNames = ""
                                fieldValues = ""
                                trovato = False

                                For k = 0 To tracciatoRecord(i).NumeroCampiRipetuti - 1
                                    fieldNames &= "," & tracciatoRecord(i + k).Nome
                                    ' The call can set trovato through its last argument. When it
                                    ' does, the rest of this group and all later repetitions are
                                    ' skipped, and the partial group is not inserted. Repetitions
                                    ' up to that point have each already produced a row, so a line
                                    ' whose first group sets trovato yields no row at all.
                                    fieldValues &= "," & tracciatoRecord(i + k).OttieniValorePosizionaleDB(riga, False, , j, tracciatoRecord(i).NumeroCampiRipetuti, trovato)
                                    If trovato Then Exit For
                                Next

                                If trovato Then Exit For

                                insertCampi = "  INSERT INTO " & nomeTabella & " (" & nomeCampoId & ",fIDImport"
                                ' A new id is asked for before every row, so each repetition gets
                                ' its own id while all repetitions share fIDImport and the leading
                                ' fields.
                                insertValori = " VALUES (" & DBCatasto.fNum(DBCatasto.ProssimoID(nomeCampoId, nomeTabella, conn)) & "," & DBCatasto.fNum(IDImport)
                                Sql = insertCampi & fieldName & fieldNames & ")" & insertValori & fieldValue & fieldValues & ")"
                                DBCatasto.ExecQry(Sql, conn)
                            Next
                            ' Setting trovato and leaving the field loop stops the group members
                            ' from being added again as ordinary fields. It also stops the
                            ' single-row insert below, because the rows for this line are already
                            ' written.
                            trovato = True
                            Exit For
                        End If
                    Next

                    ' Reached for layouts with no repeated group, such as Dati: one row with every
                    ' field of the line.
                    If Not trovato Then
                        insertCampi = "  INSERT INTO " & nomeTabella & " (" & nomeCampoId & ",fIDImport"
                        insertValori = " VALUES (" & DBCatasto.fNum(DBCatasto.ProssimoID(nomeCampoId, nomeTabella, conn)) & "," & DBCatasto.fNum(IDImport)
                        Sql = insertCampi & fieldName & ")" & insertValori & fieldValue & ")"
                        DBCatasto.ExecQry(Sql, conn)
                    End If

                Catch ex As Exception
                    ' The reader is closed before rethrowing so the file is not left open. The
                    ' message carries the line number, the original message and the SQL held in
                    ' Sql. If the failure came before this line's statement was built, that is the
                    ' previous statement.
                    file.Close()
                    Throw New Exception("Errore durante l'importazione del file terreni, riga " & contatoreRighe.ToString & ":" & ex.Message & Sql)
                End Try

            End While
            file.Close()
        Next
    End Sub


    ''' <summary>
    ''' Imports every prefix*.FAB file, one row per line. Index 5 of the '|'-split line chooses
    ''' among the five Fabbricati layouts. Every field of the chosen layout is added in list order,
    ''' with no repeated-group handling. A TipoRecord matching no case keeps the previous line's
    ''' layout, and a first line in that state throws because tracciatoRecord is Nothing.
    ''' </summary>
    Public Sub ImportFabbricati(ByVal path As IO.DirectoryInfo, ByVal nomeFile As String, ByVal IDImport As String, ByVal conn As DbConnection)
        Dim file As IO.StreamReader
        Dim files As IO.FileInfo()
        Dim riga As String
        Dim fieldName As String
        Dim fieldValue As String
        Dim Sql As String = String.Empty
        Dim tracciatoRecord As List(Of CatastoInfoField) = Nothing
        Dim nomeCampoId As String = String.Empty
        Dim nomeTabella As String = String.Empty
        Dim totaleRighe As Integer
        Dim contatoreRighe As Integer

        files = path.GetFiles(nomeFile & "*.FAB")
        For Each fi As IO.FileInfo In files
            totaleRighe = Fn.FileOttieniNumeroRighe(fi.FullName)
            file = New IO.StreamReader(fi.FullName)
            contatoreRighe = 0

            While Not file.EndOfStream
                Try
                    contatoreRighe += 1
                    RaiseEvent MessaggioImport("Import file Fabbricato: riga " & contatoreRighe.ToString & " di " & totaleRighe, nomeFile, path.Name)
                    riga = file.ReadLine
                    Select Case riga.Split("|"c)(5)
                        Case FabbricatiTipoRecord.Dati
                            tracciatoRecord = Tracciato_FabbricatiDati
                            nomeCampoId = Tracciato_FabbricatiDati_ID_TABELLA
                            nomeTabella = Tracciato_FabbricatiDati_NOME_TABELLA
                        Case FabbricatiTipoRecord.Identificativi
                            tracciatoRecord = Tracciato_FabbricatiIdentificativi
                            nomeCampoId = Tracciato_FabbricatiIdentificativi_ID_TABELLA
                            nomeTabella = Tracciato_FabbricatiIdentificativi_NOME_TABELLA
                        Case FabbricatiTipoRecord.Indirizzi
                            tracciatoRecord = Tracciato_FabbricatiIndirizzi
                            nomeCampoId = Tracciato_FabbricatiIndirizzi_ID_TABELLA
                            nomeTabella = Tracciato_FabbricatiIndirizzi_NOME_TABELLA
                        Case FabbricatiTipoRecord.RecordRiserve
                            tracciatoRecord = Tracciato_FabbricatiRecordRiserve
                            nomeCampoId = Tracciato_FabbricatiRecordRiserve_ID_TABELLA
                            nomeTabella = Tracciato_FabbricatiRecordRiserve_NOME_TABELLA
                        Case FabbricatiTipoRecord.UtilitaComuni
                            tracciatoRecord = Tracciato_FabbricatiUtilitaComuni
                            nomeCampoId = Tracciato_FabbricatiUtilitaComuni_ID_TABELLA
                            nomeTabella = Tracciato_FabbricatiUtilitaComuni_NOME_TABELLA
                    End Select
                    fieldName = "  INSERT INTO " & nomeTabella & " (" & nomeCampoId & ",fIDImport"
                    ' The id is fetched from the table chosen for this line, so each of the five
                    ' tables keeps its own sequence.
                    fieldValue = " VALUES (" & DBCatasto.fNum(DBCatasto.ProssimoID(nomeCampoId, nomeTabella, conn)) & "," & DBCatasto.fNum(IDImport)

                    For Each info As CatastoInfoField In tracciatoRecord
                        fieldName &= "," & info.Nome
                        ' OttieniValorePosizionaleDB returns the value already formatted for SQL
                        ' from the line's field at the entry's index. The column list and the
                        ' value list grow in the same order.
                        fieldValue &= "," & info.OttieniValorePosizionaleDB(riga)
                    Next
                    Sql = fieldName & ")" & fieldValue & ")"
                    DBCatasto.ExecQry(Sql, conn)
                Catch ex As Exception
                    ' Same error handling as ImportTerreni: close the reader, then rethrow with
                    ' the line number and the last SQL text. EseguiImport then deletes the supply.
                    file.Close()
                    Throw New Exception("Errore durante l'importazione del file fabbricati, riga " & contatoreRighe.ToString & ":" & ex.Message & Sql)
                End Try
            End While
            file.Close()
        Next
    End Sub
    ''' <summary>
    ''' Imports every prefix*.SOG file, one row per line. Index 3 ("P" or "G") sends the line to
    ''' CAT_SoggettiPF or CAT_SoggettiPG with that table's layout. Any other value keeps the
    ''' previous line's choice, and on the first line leaves tracciatoRecord as Nothing, which
    ''' throws inside the Try.
    ''' </summary>
    Public Sub ImportSoggetti(ByVal path As IO.DirectoryInfo, ByVal nomeFile As String, ByVal IDImport As String, ByVal conn As DbConnection)
        Dim file As IO.StreamReader
        Dim files As IO.FileInfo()
        Dim riga As String
        Dim fieldName As String
        Dim fieldValue As String
        Dim Sql As String = String.Empty
        Dim tracciatoRecord As List(Of CatastoInfoField) = Nothing
        Dim nomeCampoId As String = String.Empty
        Dim nomeTabella As String = String.Empty
        Dim totaleRighe As Integer
        Dim contatoreRighe As Integer

        files = path.GetFiles(nomeFile & "*.SOG")
        For Each fi As IO.FileInfo In files
            totaleRighe = Fn.FileOttieniNumeroRighe(fi.FullName)
            file = New IO.StreamReader(fi.FullName)
            contatoreRighe = 0
            While Not file.EndOfStream
                Try
                    contatoreRighe += 1
                    RaiseEvent MessaggioImport("Import file Soggetto: riga " & contatoreRighe.ToString & " di " & totaleRighe, nomeFile, path.Name)
                    riga = file.ReadLine
                    ' Index 3 is used here rather than 5 because subject lines keep TipoSoggetto
                    ' at position 3 in both subject layouts.
                    Select Case riga.Split("|"c)(3)
                        Case TIPO_SOGGETTO_PERSONA_FISICA
                            tracciatoRecord = Tracciato_SoggettiPF
                            nomeCampoId = Tracciato_SoggettiPF_ID_TABELLA
                            nomeTabella = Tracciato_SoggettiPF_NOME_TABELLA
                        Case TIPO_SOGGETTO_PERSONA_GIURIDICA
                            tracciatoRecord = Tracciato_SoggettiPG
                            nomeCampoId = Tracciato_SoggettiPG_ID_TABELLA
                            nomeTabella = Tracciato_SoggettiPG_NOME_TABELLA
                    End Select
                    fieldName = "  INSERT INTO " & nomeTabella & " (" & nomeCampoId & ",fIDImport"
                    fieldValue = " VALUES (" & DBCatasto.fNum(DBCatasto.ProssimoID(nomeCampoId, nomeTabella, conn)) & "," & DBCatasto.fNum(IDImport)

                    For Each info As CatastoInfoField In tracciatoRecord
                        fieldName &= "," & info.Nome
                        fieldValue &= "," & info.OttieniValorePosizionaleDB(riga)
                    Next
                    Sql = fieldName & ")" & fieldValue & ")"
                    DBCatasto.ExecQry(Sql, conn)

                Catch ex As Exception
                    file.Close()
                    Throw New Exception("Errore durante l'importazione del file soggetti, riga " & contatoreRighe.ToString & ":" & ex.Message & Sql)
                End Try
            End While
            file.Close()
        Next
    End Sub

    ''' <summary>
    ''' Imports every prefix*.TIT file with the single Titolarita layout, one CAT_Titolarita row per
    ''' line. There is no record-type switch, so every line must follow that layout. The table name
    ''' and id column are typed into the INSERT head, while ProssimoID gets them from the constants,
    ''' so the two must stay equal.
    ''' </summary>
    Public Sub ImportTitolarita(ByVal path As IO.DirectoryInfo, ByVal nomeFile As String, ByVal IDImport As String, ByVal conn As DbConnection)
        Dim file As IO.StreamReader
        Dim riga As String
        Dim fieldName As String
        Dim fieldValue As String
        Dim Sql As String = String.Empty
        Dim files As IO.FileInfo()
        Dim totaleRighe As Integer
        Dim contatoreRighe As Integer

        files = path.GetFiles(nomeFile & "*.TIT")
        For Each fi As IO.FileInfo In files

            'ricavo il numero di righe contenute dal file
            totaleRighe = Fn.FileOttieniNumeroRighe(fi.FullName)
            file = New IO.StreamReader(fi.FullName)
            contatoreRighe = 0

            While Not file.EndOfStream
                Try
                    contatoreRighe += 1
                    RaiseEvent MessaggioImport("Import File Titolarita riga " & contatoreRighe.ToString & " di " & totaleRighe, nomeFile, path.Name)

                    riga = file.ReadLine
                    fieldName = "  INSERT INTO CAT_Titolarita (IDTitolarita,fIDImport"
                    ' The id is fetched for each line on the shared connection, just before its
                    ' INSERT is built.
                    fieldValue = " VALUES (" & DBCatasto.fNum(DBCatasto.ProssimoID(Tracciato_Titolarita_ID_TABELLA, Tracciato_Titolarita_NOME_TABELLA, conn)) & "," & DBCatasto.fNum(IDImport)

                    For Each info As CatastoInfoField In Tracciato_Titolarita
                        fieldName &= "," & info.Nome
                        fieldValue &= "," & info.OttieniValorePosizionaleDB(riga)
                    Next
                    Sql = fieldName & ")" & fieldValue & ")"
                    DBCatasto.ExecQry(Sql, conn)

                Catch ex As Exception
                    file.Close()
                    ' The reader is closed before the wrapped exception goes up to EseguiImport,
                    ' which then removes all rows of this supply.
                    Throw New Exception("Errore durante l'importazione del file titolarita, riga " & contatoreRighe.ToString & ":" & ex.Message & Sql)
                End Try
            End While
            file.Close()
        Next
    End Sub

End Class
