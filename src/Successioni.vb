''' <summary>
''' Lookups for one inheritance declaration, keyed by the deceased's ID. Each returns a new
''' DataTable filled by a single query.
''' </summary>
Public Class Successioni

    ''' <summary>
    ''' Lists the deceased's properties with lookup descriptions, the deceased's share and the
    ''' deceased's name. The properties table is the left side of every join and the filter is on
    ''' its fIDDefunto column, so there is one row per property. An ID that owns no property gives
    ''' an empty table, even if the deceased exists.
    ''' </summary>
    Public Shared Function DettaglioImmobili(iddefunto As String) As DataTable
        Dim sql As String, sqlx As String, _dt As New DataTable
        Dim tIMM As String,
            tDIT As String,
            tCAT As String,
            tCom As String,
            tSCO As String
        ' Here tCom names the deceased table, while in DettaglioDefunto the same variable name
        ' holds the municipality table.
        tIMM = "successioniimmobili"
        tSCO = "successionieredi"
        tCAT = "successionitipodaticatastali"
        tDIT = "successionidiritti"
        tCom = "successionidefunti"
        ' sqlx holds the municipality table, which is joined on its codice_catastale column.
        sqlx = "comuni"


        ' Every join is a LEFT JOIN, so a property with no matching cadastral type, right,
        ' municipality or deceased still returns a row. The looked-up columns are then null.
        sql = " SELECT " & tIMM & ".fIDDefunto, " & _
        tIMM & ".IDImmobile, " & _
        tIMM & ".ProgressivoImmobile," & _
        tIMM & ".IndirizzoImmobile, " & _
        sqlx & ".comune, " & _
        sqlx & ".provincia,  " & _
        tDIT & ".DescrizioneDiritto," & _
        tIMM & ".ProgressivoParticella, " & _
        tIMM & ".Catasto, " & _
        tIMM & ".Sezione," & _
        tCAT & ".DescrizioneTipoDatiCatastali, " & _
        tIMM & ".Foglio, " & _
        tIMM & ".Particella1, " & _
        tIMM & ".Particella2, " & _
        tIMM & ".Subalterno1, " & _
        tIMM & ".Subalterno2, " & _
        tIMM & ".Denuncia1," & _
        tIMM & ".Denuncia2, " & _
        tIMM & ".AnnoDenuncia, " & _
        tIMM & ".fIDTipoNatura, " & _
        tIMM & ".SuperficieEttari, " & _
        tIMM & ".SuperficieMq, " & _
        tIMM & ".Vani," & _
        DBGallarex.fPercR(tIMM & ".QuotaDefuntoNumeratore/" & tIMM & ".QuotaDefuntoDenominatore") & " AS QuotaDefunto," & _
        tCom & ".CFDefunto, " & _
        DBGallarex.Concat(tCom & ".CognomeDefunto", "' '", tCom & ".NomeDefunto") & " AS DenominazioneDefunto " & _
        " FROM ((( " & _
        tIMM & "         LEFT JOIN " & _
        tCAT & " ON " & _
        tIMM & ".fIDTipoDatiCatastali = " & _
        tCAT & ".IDTipoDatiCatastali)          LEFT JOIN " & _
        tDIT & " ON " & _
        tIMM & ".fIDCodiceDirittoTrasferito = " & _
        tDIT & ".IDDiritto)          LEFT JOIN " & _
        sqlx & " ON " & _
        tIMM & ".Comune = " & _
        sqlx & ".codice_catastale)          LEFT JOIN " & _
        tCom & " ON " & _
        tIMM & ".fIDDefunto = " & _
        tCom & ".IDDefunto " & _
        " WHERE " & tIMM & ".fIDDefunto=" & DBGallarex.fNum(iddefunto)

        ' ExecQry receives the local table and fills it from the finished SQL text, and that same
        ' table object is returned.
        DBGallarex.ExecQry(sql, _dt)
        Return _dt
    End Function

    ''' <summary>
    ''' Gives one row per heir and property pair for the deceased, read from a single table with no
    ''' joins. Each row carries the inherited share and a yes or no flag for the first-home relief.
    ''' </summary>
    Public Shared Function DettaglioDevoluzioni(iddefunto As String) As DataTable
        Dim sql As String, _dt As New DataTable
        Dim tDEV As String
        tDEV = "successionidevoluzioni"
        ' Both share columns go through fCnDbl before the division, and the quotient goes to
        ' fPercR. The relief flag becomes 'No' only when the stored text is exactly '0', and every
        ' other value becomes 'Si'.
        sql = " SELECT " & tDEV & ".ProgressivoErede, " & tDEV & ".ProgressivoImmobile, " & _
        DBGallarex.fPercR(DBGallarex.fCnDbl(tDEV & ".QuotaDevoluzioneNumeratore") & "/ " & DBGallarex.fCnDbl(tDEV & ".QuotaDevoluzioneDenominatore")) & " AS QuotaDevoluta, " & _
        DBGallarex.IIf(tDEV & ".AgevolazionePrimaCasa='0'", "'No'", "'Si'") & " AS AgevolazionePrimaCasa " & _
        " FROM  " & tDEV & " WHERE fIDDefunto=" & DBGallarex.fNum(iddefunto) & _
        " ORDER BY " & tDEV & ".ProgressivoErede," & _
        tDEV & ".ProgressivoImmobile"

        ' Because of the ORDER BY, the rows come grouped by heir and then by property. For
        ' example, heir 1 property 2 comes before heir 2 property 1.
        DBGallarex.ExecQry(sql, _dt)
        Return _dt
    End Function

    ''' <summary>
    ''' Returns the declaration header and personal data for one deceased. The municipality and
    ''' declaration-type descriptions come back aliased or as looked-up columns, and the filter is
    ''' on the deceased table's own key.
    ''' </summary>
    Public Shared Function DettaglioDefunto(iddefunto As String) As DataTable
        Dim sql As String, _dt As New DataTable
        Dim tDEF As String, tCat As String, tTip As String, tCom As String, tDIT As String
        tDEF = "successionidefunti"
        tCom = "comuni"
        tCat = "successionitipodaticatastali"
        tTip = "successionitipidichiarazioni"
        tDIT = "successionidiritti"

        ' DataApertura, Ufficio, Volume, Numero and Sottonumero have no table prefix. Each must
        ' therefore exist in only one of the joined tables for the query to resolve.
        sql = " SELECT " & tCom & ".comune as ComuneDesc ," & tCom & ".provincia AS ProvDesc, " & _
        tTip & ".DescrizioneTipoDichiarazione,DataApertura,Ufficio,Volume,Numero,Sottonumero," & _
        tDEF & ".IDDefunto," & _
        tDEF & ".Anno, " & _
        tDEF & ".CFDefunto, " & _
        tDEF & ".CognomeDefunto, " & _
        tDEF & ".NomeDefunto, " & _
        tDEF & ".SessoDefunto, " & _
        tDEF & ".LuogoNascitaDefunto, " & _
        tDEF & ".ProvinciaNascitaDefunto, " & _
        tDEF & ".DataNascitaDefunto, " & _
        tDEF & ".IndirizzoResidenzaDefunto, " & _
        tDEF & ".CittaResidenzaDefunto, " & _
        tDEF & ".ProvinciaResidenzaDefunto "
        ' The deceased row is kept even when its municipality or declaration type has no match.
        sql = sql & " FROM (( " & _
        tDEF & "         LEFT JOIN " & _
        tCom & " ON " & _
        tDEF & ".Comune = " & _
        tCom & ".codice_catastale)          LEFT JOIN " & _
        tTip & " ON " & _
        tTip & ".IDTipoDichiarazione = " & _
        tDEF & ".TipoDichiarazione) " & _
        " WHERE IDDefunto=" & DBGallarex.fNum(iddefunto)

        DBGallarex.ExecQry(sql, _dt)
        Return _dt
    End Function

    ''' <summary>
    ''' Lists the heirs of one deceased, with each heir's category description and the deceased's
    ''' tax code and full name.
    ''' </summary>
    Public Shared Function DettaglioEredi(iddefunto As String)
        Dim sql As String, _dt As New DataTable
        Dim tEDE As String,
          tDEF As String

        tEDE = "successionieredi"
        tDEF = "successionidefunti"
        Dim tCat As String

        tCat = "successionieredicategorie"

        ' Heirs without a matching category or deceased row are still returned, with those columns
        ' null. The WHERE clause uses fIDDefunto without a prefix, and only the heirs table has a
        ' column of that name here, so the filter applies to the heirs.
        sql = " SELECT " & tEDE & ".fIDDefunto," & tEDE & ".IDErede," & tEDE & ".ProgressivoErede, " & _
         tCat & ".Descrizione, " & tEDE & ".CFErede, " & tEDE & ".Denominazione, " & tEDE & ".Sesso, " & _
         tEDE & ".CittaNascita, " & tEDE & ".ProvinciaNascita, " & tEDE & ".DataNascita, " & tEDE & ".Indirizzo, " & _
         tEDE & ".CittaResidenza, " & tEDE & ".ProvinciaResidenza, " & tDEF & ".CFDefunto, " & _
         DBGallarex.Concat(tDEF & ".CognomeDefunto", "' '", tDEF & ".NomeDefunto") & " AS DenominazioneDefunto " & _
        " FROM (" & tEDE & "             LEFT JOIN " & _
         tDEF & " ON " & tEDE & ".fIDDefunto = " & _
         tDEF & ".IDDefunto)              LEFT JOIN " & _
         tCat & " ON " & tEDE & ".fIDSuccessioneCategoria = " & _
         tCat & ".IDCategoria " & _
         " WHERE fIDDefunto=" & DBGallarex.fNum(iddefunto)

        ' The deceased's name is built by the Concat helper from surname, a quoted space and first
        ' name.
        DBGallarex.ExecQry(sql, _dt)
        Return _dt
    End Function
End Class
