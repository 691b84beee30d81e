' Defines the field layouts used when importing DOCFA data, plus a record class that writes one
' indexing row to the database. Each InizializzaTracciato_ method empties one layout list held by
' DocfaImport and refills it with DocfaInfoField entries. Each entry carries a name, a value type,
' a position number and three flag-like arguments. Two enums and two constants give names to
' import states, import kinds and two positions shared with one layout. DocfaIndicizzazione holds
' every column as a String, and its constructor sets them all to empty strings. Callers set its
' fields and then call Inserisci, which takes a new ID and runs a single INSERT; Reset clears the
' instance so it can be reused.
Imports System.Data.Common
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class DocfaImport


    ''' <summary>
    ''' The members have no explicit values, so they take 0 to 3 in declaration order (Ok 0,
    ''' FileMancanti 3). Inserting or reordering a member changes the number behind each name
    ''' wherever it is stored or compared as an integer.
    ''' </summary>
    Enum StatoControllo
        Ok
        Importato
        FileNonImportabile
        FileMancanti
    End Enum

    ''' <summary>
    ''' The members are numbered implicitly, like StatoControllo: File is 0, Cartella is 1 and
    ''' FabbricatiMaiDichiarati is 2.
    ''' </summary>
    Enum TipoImport
        File
        Cartella
        FabbricatiMaiDichiarati
    End Enum

    ''' <summary>
    ''' These two values are the third DocfaInfoField argument for CategoriaImmobile and NumeroSceda
    ''' in InizializzaTracciato_ImportCartellePlanimetrie. With 10 and 11, that layout's positions
    ''' run without a gap from 0 to 14 (…9, 10, 11, 12…). Changing either constant moves those
    ''' entries and leaves a hole or a duplicate in that sequence.
    ''' </summary>
    Public Const TRACCIATO_IMPORT_CARTELLE_IMMOBILI As Integer = 10
    Public Const TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI As Integer = 11

    ''' <summary>
    ''' Clear runs before the Adds, so a repeated call rebuilds the same three entries instead of
    ''' appending duplicates. Every layout method in this class follows that pattern. Here the third
    ''' arguments are 0, 1 and 2 in list order, and each entry passes 0, True, -1 as the last three
    ''' arguments.
    ''' </summary>
    Public Sub InizializzaTracciato_DC_LIS()
        Tracciato_DC_LIS.Clear()
        Tracciato_DC_LIS.Add(New DocfaInfoField("CodiceCatastale", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_DC_LIS.Add(New DocfaInfoField("DataEstrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 1, 0, True, -1))
        Tracciato_DC_LIS.Add(New DocfaInfoField("NumeroUiuEstratte", DocfaInfoField.Tipo.Numerico, 2, 0, True, -1))
    End Sub
    ''' <summary>
    ''' Adds 34 entries with third arguments 0 to 33, but not in list order. fIDDocfa (3) is added
    ''' first, followed by 0, 1 and 2, so list index 0 holds argument 3 and list index 3 holds
    ''' argument 2. From DataRegistrazione onward the list index and the argument agree (index 4
    ''' holds 4, index 33 holds 33).
    ''' </summary>
    Public Sub InizializzaTracciato_DC_DAT()
        Tracciato_DC_DAT.Clear()
        Tracciato_DC_DAT.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 3, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Alfanumerico, 2, 0, True, -1))
        ' From this entry to the end of the method, each third argument equals the entry's
        ' position in the list.
        Tracciato_DC_DAT.Add(New DocfaInfoField("DataRegistrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 4, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Zona", DocfaInfoField.Tipo.Alfanumerico, 5, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Categoria", DocfaInfoField.Tipo.Alfanumerico, 6, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Classe", DocfaInfoField.Tipo.Alfanumerico, 7, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Consistenza", DocfaInfoField.Tipo.Numerico, 8, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Superficie", DocfaInfoField.Tipo.Numerico, 9, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("RenditaEuro", DocfaInfoField.Tipo.Numerico, 10, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("PartitaSpeciale", DocfaInfoField.Tipo.Alfanumerico, 11, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Lotto", DocfaInfoField.Tipo.Alfanumerico, 12, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Edificio", DocfaInfoField.Tipo.Alfanumerico, 13, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Scala", DocfaInfoField.Tipo.Alfanumerico, 14, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Interno1", DocfaInfoField.Tipo.Alfanumerico, 15, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Interno2", DocfaInfoField.Tipo.Alfanumerico, 16, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano1", DocfaInfoField.Tipo.Alfanumerico, 17, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano2", DocfaInfoField.Tipo.Alfanumerico, 18, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano3", DocfaInfoField.Tipo.Alfanumerico, 19, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Piano4", DocfaInfoField.Tipo.Alfanumerico, 20, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("SezioneUrbana", DocfaInfoField.Tipo.Alfanumerico, 21, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Foglio", DocfaInfoField.Tipo.Alfanumerico, 22, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Numero", DocfaInfoField.Tipo.Alfanumerico, 23, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Denominatore", DocfaInfoField.Tipo.Numerico, 24, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Subalterno", DocfaInfoField.Tipo.Alfanumerico, 25, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Edificialita", DocfaInfoField.Tipo.Alfanumerico, 26, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("PresenzaGraffati", DocfaInfoField.Tipo.Alfanumerico, 27, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Toponimo", DocfaInfoField.Tipo.Alfanumerico, 28, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Indirizzo", DocfaInfoField.Tipo.Alfanumerico, 29, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Civico1", DocfaInfoField.Tipo.Alfanumerico, 30, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Civico2", DocfaInfoField.Tipo.Alfanumerico, 31, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("Civico3", DocfaInfoField.Tipo.Alfanumerico, 32, 0, True, -1))
        Tracciato_DC_DAT.Add(New DocfaInfoField("PresenzaUlterioriIndirizzi", DocfaInfoField.Tipo.Alfanumerico, 33, 0, True, -1))
    End Sub
    ''' <summary>
    ''' Five entries, with third arguments 2 to 6 in list order. No entry uses 0 or 1, so list index
    ''' 0 holds argument 2.
    ''' </summary>
    Public Sub InizializzaTracciato_DM_PL_LIS()
        Tracciato_DM_PL_LIS.Clear()
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroUiuDatiMetrici", DocfaInfoField.Tipo.Numerico, 2, 0, True, -1))
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroUiuSchedePlanimetriche", DocfaInfoField.Tipo.Numerico, 3, 0, True, -1))
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroRecordFileDM", DocfaInfoField.Tipo.Numerico, 4, 0, True, -1))
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroRecordFileSC", DocfaInfoField.Tipo.Numerico, 5, 0, True, -1))
        Tracciato_DM_PL_LIS.Add(New DocfaInfoField("NumeroFileArchivioPL", DocfaInfoField.Tipo.Numerico, 6, 0, True, -1))
    End Sub
    ''' <summary>
    ''' The first five entries match those of DC_DAT and SC_DAT in name, type and argument: fIDDocfa
    ''' (3) is added first, then 0, 1, 2 and 4. The remaining entries use 5 to 9, so as in DC_DAT
    ''' the list index and the third argument agree from index 4 onward.
    ''' </summary>
    Public Sub InizializzaTracciato_DM_DAT()
        Tracciato_DM_DAT.Clear()
        Tracciato_DM_DAT.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 3, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Alfanumerico, 2, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("DataRegistrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 4, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("ProgressivoPoligono", DocfaInfoField.Tipo.Numerico, 5, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoSuperficie", DocfaInfoField.Tipo.Numerico, 6, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoAmbiente", DocfaInfoField.Tipo.Alfanumerico, 7, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoAltezza", DocfaInfoField.Tipo.Numerico, 8, 0, True, -1))
        Tracciato_DM_DAT.Add(New DocfaInfoField("PoligonoAltezzaMax", DocfaInfoField.Tipo.Numerico, 9, 0, True, -1))
    End Sub
    Public Sub InizializzaTracciato_SC_DAT()
        Tracciato_SC_DAT.Clear()
        Tracciato_SC_DAT.Add(New DocfaInfoField("fIDDocfa", DocfaInfoField.Tipo.Alfanumerico, 3, 0, True, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1, 0, True, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Alfanumerico, 2, 0, True, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("DataRegistrazione", DocfaInfoField.Tipo.DataGGMMAAAA, 4, 0, True, -1))
        ' This is the only entry in any of these layouts whose fifth argument is False; every
        ' other entry passes True.
        Tracciato_SC_DAT.Add(New DocfaInfoField("NomeFilePlanimetrico", DocfaInfoField.Tipo.Alfanumerico, 5, 0, False, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("NumeroScheda", DocfaInfoField.Tipo.Numerico, 6, 0, True, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("Formato", DocfaInfoField.Tipo.Alfanumerico, 7, 0, True, -1))
        Tracciato_SC_DAT.Add(New DocfaInfoField("Scala", DocfaInfoField.Tipo.Numerico, 8, 0, True, -1))
    End Sub
    ''' <summary>
    ''' Entries are added in order 0 to 7, so each third argument equals its list index.
    ''' IdentificativoImmobile is typed Numerico here, whereas DC_DAT, DM_DAT and SC_DAT type it
    ''' Alfanumerico.
    ''' </summary>
    Public Sub InizializzaTracciato_ImportCartelleImmobili()
        Tracciato_ImportCartelleImmobili.Clear()
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Numerico, 2, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("SezioneUrbana", DocfaInfoField.Tipo.Alfanumerico, 3, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Foglio", DocfaInfoField.Tipo.Alfanumerico, 4, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Numero", DocfaInfoField.Tipo.Alfanumerico, 5, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Denominatore", DocfaInfoField.Tipo.Numerico, 6, 0, True, -1))
        Tracciato_ImportCartelleImmobili.Add(New DocfaInfoField("Subalterno", DocfaInfoField.Tipo.Alfanumerico, 7, 0, True, -1))
    End Sub
    ''' <summary>
    ''' Fifteen entries are added in order with third arguments 0 to 14. Two of those positions come
    ''' from the TRACCIATO_IMPORT_CARTELLE_ constants rather than literals, so the sequence stays
    ''' contiguous only while those constants remain 10 and 11.
    ''' </summary>
    Public Sub InizializzaTracciato_ImportCartellePlanimetrie()
        Tracciato_ImportCartellePlanimetrie.Clear()
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Numerico, 2, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("IdentificativoScheda", DocfaInfoField.Tipo.Numerico, 3, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("ProgressivoScheda", DocfaInfoField.Tipo.Numerico, 4, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("TipoRecord", DocfaInfoField.Tipo.Alfanumerico, 5, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("DataPresentazione", DocfaInfoField.Tipo.DataGGMMAAAA, 6, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("TipoNota", DocfaInfoField.Tipo.Alfanumerico, 7, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("NumeroNota", DocfaInfoField.Tipo.Alfanumerico, 8, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("AnnoNota", DocfaInfoField.Tipo.Numerico, 9, 0, True, -1))
        ' CategoriaImmobile takes its position from TRACCIATO_IMPORT_CARTELLE_IMMOBILI (10), and
        ' NumeroSceda on the next line takes TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI (11).
        ' Editing those constants moves these entries without any change to this method.
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("CategoriaImmobile", DocfaInfoField.Tipo.Alfanumerico, TRACCIATO_IMPORT_CARTELLE_IMMOBILI, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("NumeroSceda", DocfaInfoField.Tipo.Numerico, TRACCIATO_IMPORT_CARTELLE_IDENTIFICATIVI, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("PreScheda", DocfaInfoField.Tipo.Numerico, 12, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("FormatoAcquisizione", DocfaInfoField.Tipo.Alfanumerico, 13, 0, True, -1))
        Tracciato_ImportCartellePlanimetrie.Add(New DocfaInfoField("Scala", DocfaInfoField.Tipo.Numerico, 14, 0, True, -1))
    End Sub

    ''' <summary>
    ''' Ten entries with third arguments 0 to 9 in list order. TipoRecord is typed Numerico here,
    ''' whereas the planimetry layout types its TipoRecord Alfanumerico.
    ''' </summary>
    Public Sub InizializzaTracciato_ImportCartelleIdentificativi()
        Tracciato_ImportCartelleIdentificativi.Clear()
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("CodiceAmministrativo", DocfaInfoField.Tipo.Alfanumerico, 0, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Sezione", DocfaInfoField.Tipo.Alfanumerico, 1, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("IdentificativoImmobile", DocfaInfoField.Tipo.Numerico, 2, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("IdentificativoScheda", DocfaInfoField.Tipo.Numerico, 3, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Progressivo", DocfaInfoField.Tipo.Numerico, 4, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("TipoRecord", DocfaInfoField.Tipo.Numerico, 5, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Superficie", DocfaInfoField.Tipo.Numerico, 6, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Ambiente", DocfaInfoField.Tipo.Alfanumerico, 7, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("Altezza", DocfaInfoField.Tipo.Numerico, 8, 0, True, -1))
        Tracciato_ImportCartelleIdentificativi.Add(New DocfaInfoField("AltezzaMAX", DocfaInfoField.Tipo.Numerico, 9, 0, True, -1))
    End Sub

    ''' <summary>
    ''' Any handler passed where this delegate is expected must take exactly three ByVal String
    ''' parameters: the message text, the leading part of a file name and a path.
    ''' </summary>
    Public Delegate Sub MessaggioImportDelegato(ByVal messaggio As String, ByVal fileNameParteIniziale As String, ByVal path As String)
End Class

''' <summary>
''' Every column is held as a String, including numeric, decimal and date values. Conversion to SQL
''' form happens only inside Inserisci, where each field goes through the formatter chosen for its
''' column.
''' </summary>
Public Class DocfaIndicizzazione

    ''' <summary>
    ''' Inserisci overwrites this field with a freshly fetched ID, so a value assigned by the caller
    ''' is not what gets inserted. After the call it holds the key of the new row.
    ''' </summary>
    Public IDIndicizzazione As String
    Public FMD As String
    Public Sezione As String
    Public Foglio As String
    Public Numero As String
    Public Denominatore As String
    Public Subalterno As String
    Public TipoOperazione As String
    Public Planimetria As String
    Public PeriodoRiferimento As String
    Public ProtocolloDOCFA As String
    Public AnnoCostruzione As String
    Public AnnoRistrutturazione As String
    Public Categoria As String
    Public Piano As String
    Public Classe As String
    Public SuperficieCatastale As String
    Public Rendita As String
    Public SupTotMod2NB As String
    Public SupLordaA As String
    Public SupNettaA As String
    Public SupNettaMagg80 As String
    Public AccIndBC As String
    Public DipEsclusiveDE As String
    Public PertinenzeEsclusiveFH As String
    Public Altezza As String
    Public AreeScoperte As String
    Public Indirizzo As String
    Public Civico As String
    Public DataRealizzazione As String
    Public DichiaranteCognome As String
    Public DichiaranteNome As String
    Public IntestatariCF As String
    Public IntestatariDenominazione As String
    Public fIDImport As String
    Public fIDDocfa As String
    Public fIDImportIDDocfa As String
    Public fIDFMDImmobile As String
    Public FMDPeriodoRiferimento As String
    Public FMDOrigSez As String
    Public FMDOrigFog As String
    Public FMDOrigNum As String
    Public FlagFinanziaria2005 As String 'flag
    Public NumeroMappale As String
    Public Annotazioni As String
    Public CausalePresentazione As String
    Public DestinazioneUso As String
    Public IDUnitaImmobiliari As String


    ''' <summary>
    ''' Calling Reset here gives every field "" instead of Nothing. As a result, the formatters in
    ''' Inserisci receive an empty string, not Nothing, for any field the caller never assigned.
    ''' </summary>
    Sub New()
        Reset()
    End Sub

    ''' <summary>
    ''' Takes the current field values and writes them as one row of DocfaIndicizzazione. It fetches
    ''' the next ID first, then builds the column list and the VALUES list as a single SQL string,
    ''' and runs that string through DBDocfa. Nothing is returned; the only visible result is the
    ''' new ID left in IDIndicizzazione.
    ''' </summary>
    Sub Inserisci()

        ' The ID must be fetched before the query text is built, because it is the first value
        ' concatenated into VALUES. Storing it in Me also lets the caller read the new key after
        ' the insert.
        Me.IDIndicizzazione = Dichiarazioni.DBDocfa.ProssimoID("IDIndicizzazione", "DocfaIndicizzazione", Nothing, Nothing)

        Dim Qry As String

        ' The column names and the VALUES list are paired purely by position: there are 48 of
        ' each, in the same order as the class fields. Adding, removing or moving a column means
        ' changing both lists at the same place, otherwise values land in the wrong columns. The
        ' leading comma on each name keeps the names separated once the pieces are joined.
        Qry = "  INSERT INTO DocfaIndicizzazione(" & _
"IDIndicizzazione " & _
",FMD " & _
",Sezione " & _
",Foglio " & _
",Numero " & _
",Denominatore " & _
",Subalterno " & _
",TipoOperazione " & _
",Planimetria " & _
",PeriodoRiferimento " & _
",ProtocolloDOCFA " & _
",AnnoCostruzione " & _
",AnnoRistrutturazione " & _
",Categoria " & _
",Piano " & _
",Classe " & _
",SuperficieCatastale" & _
",Rendita  " & _
",SupTotMod2NB " & _
",SupLordaA " & _
",SupNettaA " & _
",SupNettaMagg80 " & _
",AccIndBC " & _
",DipEsclusiveDE " & _
",PertinenzeEsclusiveFH " & _
",Altezza " & _
",AreeScoperte " & _
",Indirizzo " & _
",Civico " & _
",DataRealizzazione  " & _
",DichiaranteCognome " & _
",DichiaranteNome " & _
",IntestatariCF " & _
",IntestatariDenominazione " & _
",fIDImport " & _
",fIDDocfa " & _
",fIDImportIDDocfa " & _
",fIDFMDImmobile " & _
",FMDPeriodoRiferimento " & _
",FMDOrigSez " & _
",FMDOrigFog " & _
",FMDOrigNum " & _
",FlagFinanziaria2005" & _
",NumeroMappale  " & _
",Annotazioni " & _
",CausalePresentazione " & _
",DestinazioneUso " & _
",IDUnitaImmobiliari) "

        ' Each value passes through the DBDocfa formatter chosen for its column: fStr for most
        ' text, fNum for the ID, counts, years and surfaces, fDbl only for Rendita, and fDate only
        ' for DataRealizzazione. The formatter, not the field's String type, decides how each
        ' literal appears in the SQL. Changing a column's database type therefore means changing
        ' its formatter here too.
        Qry += " VALUES " & _
"                        (" & Dichiarazioni.DBDocfa.fNum(Me.IDIndicizzazione) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.FMD) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Sezione) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Foglio) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Numero) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.Denominatore) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Subalterno) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.TipoOperazione) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Planimetria) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.PeriodoRiferimento) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.ProtocolloDOCFA) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.AnnoCostruzione) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.AnnoRistrutturazione) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Categoria) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Piano) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Classe) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.SuperficieCatastale) & _
          "," & Dichiarazioni.DBDocfa.fDbl(Me.Rendita) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.SupTotMod2NB) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.SupLordaA) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.SupNettaA) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.SupNettaMagg80) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.AccIndBC) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.DipEsclusiveDE) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.PertinenzeEsclusiveFH) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.Altezza) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.AreeScoperte) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Indirizzo) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Civico) & _
          "," & Dichiarazioni.DBDocfa.fDate(Me.DataRealizzazione) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.DichiaranteCognome) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.DichiaranteNome) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.IntestatariCF) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.IntestatariDenominazione) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.fIDImport) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.fIDDocfa) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.fIDImportIDDocfa) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.fIDFMDImmobile) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.FMDPeriodoRiferimento) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.FMDOrigSez) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.FMDOrigFog) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.FMDOrigNum) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.FlagFinanziaria2005) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.NumeroMappale) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.Annotazioni) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.CausalePresentazione) & _
          "," & Dichiarazioni.DBDocfa.fStr(Me.DestinazioneUso) & _
          "," & Dichiarazioni.DBDocfa.fNum(Me.IDUnitaImmobiliari) & _
       ")"

        ' The statement runs once, with no transaction and no return value from Inserisci. The
        ' caller learns of a failed insert only through whatever ExecQry does on error.
        Dichiarazioni.DBDocfa.ExecQry(Qry)

    End Sub
    ''' <summary>
    ''' Sets all 48 fields back to "". Call it between records when reusing one instance, so values
    ''' from the previous row are not carried into the next Inserisci. IDIndicizzazione is cleared
    ''' as well, though Inserisci replaces it anyway.
    ''' </summary>
    Sub Reset()
        Me.IDIndicizzazione = ""
        Me.FMD = ""
        Me.Sezione = ""
        Me.Foglio = ""
        Me.Numero = ""
        Me.Denominatore = ""
        Me.Subalterno = ""
        Me.TipoOperazione = ""
        Me.Planimetria = ""
        Me.PeriodoRiferimento = ""
        Me.ProtocolloDOCFA = ""
        Me.AnnoCostruzione = ""
        Me.AnnoRistrutturazione = ""
        Me.Categoria = ""
        Me.Piano = ""
        Me.Classe = ""
        Me.SuperficieCatastale = ""
        Me.Rendita = ""
        Me.SupTotMod2NB = ""
        Me.SupLordaA = ""
        Me.SupNettaA = ""
        Me.SupNettaMagg80 = ""
        Me.AccIndBC = ""
        Me.DipEsclusiveDE = ""
        Me.PertinenzeEsclusiveFH = ""
        Me.Altezza = ""
        Me.AreeScoperte = ""
        Me.Indirizzo = ""
        Me.Civico = ""
        Me.DataRealizzazione = ""
        Me.DichiaranteCognome = ""
        Me.DichiaranteNome = ""
        Me.IntestatariCF = ""
        Me.IntestatariDenominazione = ""
        Me.fIDImport = ""
        Me.fIDDocfa = ""
        Me.fIDImportIDDocfa = ""
        Me.fIDFMDImmobile = ""
        Me.FMDPeriodoRiferimento = ""
        Me.FMDOrigSez = ""
        Me.FMDOrigFog = ""
        Me.FMDOrigNum = ""
        Me.FlagFinanziaria2005 = ""
        Me.NumeroMappale = ""
        Me.Annotazioni = ""
        Me.CausalePresentazione = ""
        Me.DestinazioneUso = ""
        Me.IDUnitaImmobiliari = ""
    End Sub
End Class
