' Describes one field of a text record (where it sits, how wide it is, its data type and its
' cleanup options) and turns the field's raw text into a display string or into a value passed to
' the DB helpers. The record-reading methods first isolate the text, trim it and blank it when it
' equals an entry of VuotoSeValori. The text is a fixed-width slice for OttieniValoreFormattato
' and OttieniValoreDB, and one separator-delimited element for OttieniValorePosizionaleDB. Each
' method then branches on TipoDato to strip zeros, collapse spaces, insert a decimal point or
' reorder date digits into GG/MM/AAAA. FormattaValoreDB skips extraction and works on a value the
' caller already holds. Settings come from the constructor or the properties and the methods only
' read them, so one instance can be reused across many records.
Imports Orm.Data
Public Class InfoField
    Private mNome As String
    Private mLunghezza As Integer
    ''' <summary>
    ''' Zero-based start: a character index for the fixed-width methods but an element index after
    ''' splitting for OttieniValorePosizionaleDB; the constructor default of -1 has to be replaced
    ''' before any extraction, since Substring and array indexing reject it.
    ''' </summary>
    Private mInizioCampo As Integer
    Private mRimuoviZeroIniziali As Boolean
    ''' <summary>
    ''' Selects the Select Case branch in every conversion method; a method that has no branch for
    ''' the value throws NotImplementedException.
    ''' </summary>
    Private mTipoDato As Tipo
    ''' <summary>
    ''' Trimmed field text equal to any of these values is treated as empty before type handling;
    ''' Nothing skips the check.
    ''' </summary>
    Private mVuotoSeValori As String()
    ''' <summary>
    ''' Only its first character is used, through CChar, and padding in FormattaValoreDB runs only
    ''' when this is non-empty.
    ''' </summary>
    Private mPadChar As String
    ''' <summary>
    ''' Must not be Nothing whenever PadChar is non-empty, because FormattaValoreDB reads its Length
    ''' in the padding loop.
    ''' </summary>
    Private mPadLeftLenght As Integer()
    Private mNomeDatabase As String
    ''' <summary>
    ''' When True, which is the constructor default, the offset argument of the fixed-width methods
    ''' is ignored.
    ''' </summary>
    Private mIgnoraOffset As Boolean
    Private mStringaAttivante As String

    Public Property Nome As String
        Get
            Return mNome
        End Get
        Set(ByVal value As String)
            mNome = value
        End Set
    End Property
    Public Property Lunghezza As Integer
        Get
            Return mLunghezza
        End Get
        Set(ByVal value As Integer)
            mLunghezza = value
        End Set
    End Property
    Public Property InizioCampo As Integer
        Get
            Return mInizioCampo
        End Get
        Set(ByVal value As Integer)
            mInizioCampo = value
        End Set
    End Property
    Public Property RimuoviZeroIniziali As Boolean
        Get
            Return mRimuoviZeroIniziali
        End Get
        Set(ByVal value As Boolean)
            mRimuoviZeroIniziali = value
        End Set
    End Property
    Public Property TipoDato As Tipo
        Get
            Return mTipoDato
        End Get
        Set(ByVal value As Tipo)
            mTipoDato = value
        End Set
    End Property
    Public Property VuotoSeValori As String()
        Get
            Return mVuotoSeValori
        End Get
        Set(ByVal value As String())
            mVuotoSeValori = value
        End Set
    End Property
    Public Property PadChar As String
        Get
            Return mPadChar
        End Get
        Set(ByVal value As String)
            mPadChar = value
        End Set
    End Property
    ''' <summary>
    ''' corrisponde all'indice per ogni lunghezza
    ''' </summary>
    Public Property PadLeftLenght As Integer()
        Get
            Return mPadLeftLenght
        End Get
        Set(ByVal value As Integer())
            mPadLeftLenght = value
        End Set
    End Property
    Public Property NomeDatabase As String
        Get
            Return mNomeDatabase
        End Get
        Set(ByVal value As String)
            mNomeDatabase = value
        End Set
    End Property
    Public Property IgnoraOffset As Boolean
        Get
            Return mIgnoraOffset
        End Get
        Set(ByVal value As Boolean)
            mIgnoraOffset = value
        End Set
    End Property
    ''' <summary>
    ''' la stringa attivante è la stringa che deve presente perchè l'istanza sia attiva
    ''' default = ""
    ''' </summary>
    Public Property StringaAttivante As String
        Get
            Return mStringaAttivante
        End Get
        Set(ByVal value As String)
            mStringaAttivante = value
        End Set
    End Property

    ''' <summary>
    ''' Slices Lunghezza characters at InizioCampo, shifted by offset only when IgnoraOffset is
    ''' False: InizioCampo 10 with offset 3 reads from index 13. Substring throws if the slice runs
    ''' past the end of str. The trimmed text then goes through the empty-value list and the
    ''' TipoDato branch, and the plain string is returned with no DB conversion.
    ''' </summary>
    Function OttieniValoreFormattato(ByVal str As String, Optional ByVal offset As Integer = 0) As String
        Dim res As String = str.Substring(If(IgnoraOffset, InizioCampo, InizioCampo + offset), Lunghezza).Trim
        ' Matching is exact against trimmed text, and the first hit blanks the value, so a list
        ' entry with surrounding spaces can never match.
        If VuotoSeValori IsNot Nothing Then
            For Each vL As String In VuotoSeValori
                If vL = res Then
                    res = ""
                    Exit For
                End If
            Next
        End If

        Select Case TipoDato
            Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                ' Zero stripping, when enabled, runs before the subtype-specific cleanup, so the
                ' later steps see the stripped text.
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    res = RimuoviZeroSpazioFinale(res)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then
                    ' Replace is repeated because one pass only halves each run of spaces: four
                    ' spaces become two and then one, so "a    b" ends as "a b".
                    While res.Contains("  ")
                        res = res.Replace("  ", " ")
                    End While
                End If
                Return res
            Case Tipo.Data
                ' Both the compact and the slashed all-zero forms mean no date; any other text is
                ' returned exactly as read, without reformatting.
                If res = "00000000" Or res = "00/00/0000" Then
                    Return ""
                Else : Return res
                End If
            Case Tipo.DataAAMMGG
                If res = "000000" Then
                    res = ""
                End If

                ' AAMMGG is rearranged to GG/MM/20AA with the century fixed at 20, so "120304"
                ' becomes "04/03/2012"; text shorter than six characters makes Substring throw.
                If res <> "" Then
                    Dim mm As String = res.Substring(2, 2)
                    Dim gg As String = res.Substring(4, 2)
                    Dim aa As String = "20" & res.Substring(0, 2)
                    res = gg & "/" & mm & "/" & aa
                End If
                Return res
            Case Tipo.DataGGMMAAAA
                If res = "00000000" Then
                    res = ""
                End If

                ' A "00" day or month is replaced by "01" before joining, so "00001999" becomes
                ' "01/01/1999".
                If res <> "" Then
                    Dim gg As String = res.Substring(0, 2)
                    Dim mm As String = res.Substring(2, 2)
                    Dim aa As String = res.Substring(4, 4)
                    If gg = "00" Then gg = "01"
                    If mm = "00" Then mm = "01"
                    res = gg & "/" & mm & "/" & aa
                End If
                Return res
            Case Tipo.DataAAAAMMGG
                If res = "00000000" Then
                    res = ""
                End If

                ' AAAAMMGG becomes GG/MM/AAAA, so "20120300" becomes "01/03/2012"; only the day is
                ' patched in this branch and a "00" month is kept.
                If res <> "" Then
                    Dim mm As String = res.Substring(4, 2)
                    Dim gg As String = res.Substring(6, 2)
                    Dim aa As String = res.Substring(0, 4)
                    If gg = "00" Then gg = "01"

                    res = gg & "/" & mm & "/" & aa
                End If
                Return res
            Case Tipo.Numerico
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                ' Non-empty text rejected by IsLong is blanked; the comma-to-dot swap runs after
                ' that check.
                If Not IsLong(res) And res <> "" Then
                    res = ""
                End If
                res = res.Replace(",", ".")
                Return res

            Case Tipo.NumericoIIIIIIID
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                ' The last digit becomes the decimal, so "1234" gives "123.4"; this branch does
                ' not pad, and a single digit "5" gives ".5".
                If res <> "" Then
                    res = res.Substring(0, res.Length - 1) & "." & res.Substring(res.Length - 1, 1)
                End If
                Return res

            Case Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' Short values are padded first, as in the positional method: "5" becomes
                    ' "005" and then "0.05". The three-decimal cases below pad to four.
                    If res.Length < 3 Then res = res.PadLeft(3, "0"c)
                    res = res.Substring(0, res.Length - 2) & "." & res.Substring(res.Length - 2, 2)
                End If
                Return res

            Case Tipo.NumericoIIIIIIIDDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' Padding to four keeps at least one integer digit: "42" becomes "0042" and
                    ' then "0.042".
                    If res.Length < 4 Then res = res.PadLeft(4, "0"c)
                    res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
                End If
                Return res
            Case Tipo.NumericoVirgola
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1).Trim
                ' No validation in this branch; the text is returned with commas turned into dots.
                res = res.Replace(",", ".")
                Return res
            Case Tipo.NumericoIIIDDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' Same split as NumericoIIIIIIIDDD: "12345" gives "12.345" and "7" gives
                    ' "0.007".
                    If res.Length < 4 Then res = res.PadLeft(4, "0"c)
                    res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
                End If
                Return res
            Case Tipo.DataGGMMAA
                If res = "000000" Then
                    res = ""
                End If
                ' GGMMAA becomes GG/MM/20AA; unlike DataGGMMAAAA, a "00" day or month is kept as
                ' read.
                If res <> "" Then
                    Dim gg As String = res.Substring(0, 2)
                    Dim mm As String = res.Substring(2, 2)
                    Dim aa As String = "20" & res.Substring(4, 2)
                    res = gg & "/" & mm & "/" & aa

                End If
                Return res
            ' DataAmericana, AlfanumericoRimuoviPrefissoSuffisso and Decimale have no branch here
            ' and end in NotImplementedException.
            Case Else
                Throw New NotImplementedException : End Select
    End Function
    ''' <summary>
    ''' Same slicing, blanking and per-type parsing as OttieniValoreFormattato, but each branch
    ''' hands its text to a DB helper: fStr for text, fNum for numbers, and fDate for dates. When
    ''' confronto is True, date branches return CStr of DB.fDateCmp instead.
    ''' </summary>
    Function OttieniValoreDB(ByVal str As String, Optional ByVal confronto As Boolean = False, Optional ByVal offset As Integer = 0) As String
        Dim res As String = str.Substring(If(IgnoraOffset, InizioCampo, InizioCampo + offset), Lunghezza).Trim
        If VuotoSeValori IsNot Nothing Then
            For Each vL As String In VuotoSeValori
                If vL = res Then
                    res = ""
                    Exit For
                End If
            Next
        End If

        Select Case TipoDato
            Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    res = RimuoviZeroSpazioFinale(res)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then
                    While res.Contains("  ")
                        res = res.Replace("  ", " ")
                    End While
                End If

                Return DB.fStr(res)
            Case Tipo.Data
                If res = "00000000" Or res = "00/00/0000" Then
                    ' The zero placeholders are passed on as an empty string, so DB.fDate is still
                    ' called for them.
                    Return DB.fDate("")
                Else : Return DB.fDate(res)
                End If

            Case Tipo.DataAAMMGG
                If res = "000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim mm As String = res.Substring(2, 2)
                    Dim gg As String = res.Substring(4, 2)
                    Dim aa As String = "20" & res.Substring(0, 2)
                    res = gg & "/" & mm & "/" & aa
                End If
                ' confronto is checked at the end of every date branch of this method except Data,
                ' which always uses DB.fDate.
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)
            Case Tipo.DataGGMMAAAA
                If res = "00000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim gg As String = res.Substring(0, 2)
                    Dim mm As String = res.Substring(2, 2)
                    Dim aa As String = res.Substring(4, 4)
                    If gg = "00" Then gg = "01"
                    If mm = "00" Then mm = "01"
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)
            Case Tipo.DataAAAAMMGG
                If res = "00000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim mm As String = res.Substring(4, 2)
                    Dim gg As String = res.Substring(6, 2)
                    Dim aa As String = res.Substring(0, 4)
                    If gg = "00" Then gg = "01"
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)
            Case Tipo.Numerico
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If Not IsLong(res) And res <> "" Then
                    res = ""
                End If
                res = res.Replace(",", ".")

                ' Text blanked by the IsLong check reaches DB.fNum as an empty string.
                Return DB.fNum(res)

            Case Tipo.NumericoIIIIIIID
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' The last digit becomes the decimal: "12345" gives "1234.5".
                    res = res.Substring(0, res.Length - 1) & "." & res.Substring(res.Length - 1, 1)
                End If
                Return DB.fNum(res)

            Case Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' The last two digits become the decimals: "12345" gives "123.45".
                    res = res.Substring(0, res.Length - 2) & "." & res.Substring(res.Length - 2, 2)
                End If
                Return DB.fNum(res)
            Case Tipo.NumericoIIIIIIIDDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' The last three digits become the decimals: "12345" gives "12.345".
                    res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
                End If
                Return DB.fNum(res)
            Case Tipo.NumericoVirgola
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1).Trim
                res = res.Replace(",", ".")
                Return DB.fNum(res)
            Case Tipo.NumericoIIIDDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
                End If
                Return DB.fNum(res)
            Case Tipo.DataGGMMAA
                If res = "000000" Then
                    res = ""
                End If
                If res <> "" Then
                    Dim gg As String = res.Substring(0, 2)
                    Dim mm As String = res.Substring(2, 2)
                    Dim aa As String = "20" & res.Substring(4, 2)
                    res = gg & "/" & mm & "/" & aa

                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)
            Case Else
                Throw New NotImplementedException : End Select
    End Function
    ''' <summary>
    ''' Reads a delimited record instead of a fixed-width one: str is split on the first character
    ''' of separatore, and InizioCampo picks the zero-based element. With "a|b|c", InizioCampo 1
    ''' yields "b" and InizioCampo 3 yields "". Lunghezza, offset and IgnoraOffset play no part, and
    ''' only a subset of Tipo is handled.
    ''' </summary>
    Function OttieniValorePosizionaleDB(ByVal str As String, Optional ByVal confronto As Boolean = False, Optional ByVal separatore As String = "|") As String
        Dim s As String = str
        Dim [aS] As String() = s.Split(CChar(separatore))
        Dim res As String
        ' A record with too few elements gives an empty value instead of an index error.
        If [aS].Length <= InizioCampo Then
            res = ""
        Else : res = [aS](InizioCampo).Trim
        End If

        If VuotoSeValori IsNot Nothing Then
            For Each vL As String In VuotoSeValori
                If vL = res Then
                    res = ""
                    Exit For
                End If
            Next
        End If

        Select Case TipoDato
            Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    res = RimuoviZeroSpazioFinale(res)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then
                    While res.Contains("  ")
                        res = res.Replace("  ", " ")
                    End While
                End If

                Return DB.fStr(res)
            Case Tipo.Data

                ' The element goes to DB.fDate unchanged, with no all-zero check and no confronto
                ' switch.
                Return DB.fDate(res)
            Case Tipo.DataAAMMGG
                If res = "000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim mm As String = res.Substring(2, 2)
                    Dim gg As String = res.Substring(4, 2)
                    Dim aa As String = "20" & res.Substring(0, 2)
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)
            Case Tipo.DataGGMMAAAA
                If res = "00000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim gg As String = res.Substring(0, 2)
                    Dim mm As String = res.Substring(2, 2)
                    Dim aa As String = res.Substring(4, 4)
                    If gg = "00" Then gg = "01"
                    If mm = "00" Then mm = "01"
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)

            Case Tipo.Numerico
                ' Validation here uses isDouble, and the result of zero stripping is trimmed again
                ' before the check.
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1).Trim
                If Not isDouble(res) And res <> "" Then
                    res = ""
                End If
                res = res.Replace(",", ".")

                Return DB.fNum(res)
            Case Tipo.NumericoIIIIIIID
                res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' Padding to two keeps an integer digit: "7" becomes "07" and then "0.7".
                    If res.Length < 2 Then res = res.PadLeft(2, "0"c)
                    res = res.Substring(0, res.Length - 1) & "." & res.Substring(res.Length - 1, 1)
                End If
                Return DB.fNum(res)
            Case Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' "5" becomes "005" and then "0.05"; "12345" gives "123.45".
                    If res.Length < 3 Then res = res.PadLeft(3, "0"c)
                    res = res.Substring(0, res.Length - 2) & "." & res.Substring(res.Length - 2, 2)
                End If
                Return DB.fNum(res)
            Case Tipo.NumericoIIIIIIIDDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' "42" becomes "0042" and then "0.042".
                    If res.Length < 4 Then res = res.PadLeft(4, "0"c)
                    res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
                End If
                Return DB.fNum(res)
            Case Else
                Throw New NotImplementedException : End Select
    End Function
    ''' <summary>
    ''' restituisce il valore dell'infofield convertiro in formato SQl
    ''' </summary>
    Function FormattaValoreDB(ByVal valore As String, Optional ByVal confronto As Boolean = False, Optional ByVal carPrefisso As String = "", Optional ByVal carPostFisso As String = "") As String
        ' Receives the field value itself rather than a record, so there is no slicing, trimming
        ' or empty-value check here. carPrefisso and carPostFisso matter only for
        ' AlfanumericoRimuoviPrefissoSuffisso.
        Dim res As String = valore
        Dim [aS] As String()
        Select Case TipoDato
            Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri, Tipo.AlfanumericoRimuoviPrefissoSuffisso
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                ' The first threshold not smaller than the current length wins: with PadLeftLenght
                ' {5, 10} and PadChar "0", "123" becomes "00123" and "1234567" becomes
                ' "0001234567". Values longer than every threshold stay as they are.
                If PadChar <> "" And res <> "" Then
                    For i As Integer = 0 To PadLeftLenght.Length - 1
                        If res.Length <= PadLeftLenght(i) Then
                            res = res.PadLeft(PadLeftLenght(i), CChar(PadChar))
                            Exit For
                        End If
                    Next
                End If

                ' Zero removal runs before the padding, so the padding stays; the cleanup steps
                ' below see the padded value.
                If TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    res = RimuoviZeroSpazioFinale(res)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then
                    While res.Contains("  ")
                        res = res.Replace("  ", " ")
                    End While
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviPrefissoSuffisso Then
                    ' Prefix and suffix are trimmed and compared with the trimmed value, so
                    ' "<abc>" with "<" and ">" gives "abc"; an empty prefix or suffix always
                    ' matches and removes nothing.
                    If res.Trim.StartsWith(carPrefisso.Trim) Then
                        res = res.Trim.Substring(carPrefisso.Trim.Length)
                    End If
                    If res.Trim.EndsWith(carPostFisso.Trim) Then
                        res = res.Trim.Substring(0, res.Trim.Length - carPostFisso.Trim.Length).Trim
                    End If
                End If


                Return DB.fStr(res)
            Case Tipo.Data

                ' Dots become slashes and anything past ten characters is cut, so "dd.mm.yyyy
                ' hh:mm" reaches DB.fDate as "dd/mm/yyyy".
                res = res.Replace(".", "/")
                If res.Length > 10 Then res = res.Substring(0, 10)
                Return DB.fDate(res)
            Case Tipo.DataAmericana
                res = res.Replace(".", "/")
                If res.Length > 10 Then res = res.Substring(0, 10)
                ' The first two parts are swapped, turning MM/GG/AAAA into GG/MM/AAAA; with fewer
                ' than three parts the text goes to DB.fDate unchanged.
                [aS] = res.Split(CChar("/"))
                If [aS].Length >= 3 Then
                    Return DB.fDate([aS](1) & "/" & [aS](0) & "/" & [aS](2))
                Else
                    Return DB.fDate(res)

                End If
            Case Tipo.DataAAMMGG
                If res = "000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim mm As String = res.Substring(2, 2)
                    Dim gg As String = res.Substring(4, 2)
                    Dim aa As String = "20" & res.Substring(0, 2)
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)
            Case Tipo.DataAAAAMMGG
                ' Both six and eight zeros count as empty here; any other value needs at least
                ' eight characters, and a "00" day is kept as given.
                If res = "000000" Or res = "00000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim mm As String = res.Substring(4, 2)
                    Dim gg As String = res.Substring(6, 2)
                    Dim aa As String = res.Substring(0, 4)
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)

            Case Tipo.DataGGMMAAAA
                If res = "00000000" Then
                    res = ""
                End If

                If res <> "" Then
                    Dim gg As String = res.Substring(0, 2)
                    Dim mm As String = res.Substring(2, 2)
                    Dim aa As String = res.Substring(4, 4)
                    If gg = "00" Then gg = "01"
                    If mm = "00" Then mm = "01"
                    res = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return CStr(DB.fDateCmp(res)) Else : Return DB.fDate(res)

            Case Tipo.Numerico
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1).Trim
                ' Non-empty text rejected by IsLong is blanked before DB.fNum.
                If Not IsLong(res) And res <> "" Then res = ""
                res = res.Replace(",", ".")
                Return DB.fNum(res)

            Case Tipo.Decimale
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1).Trim
                ' The comma is replaced before the isDouble check, so "3,5" is tested as "3.5";
                ' the result goes to DB.fDbl rather than DB.fNum.
                res = res.Replace(",", ".")
                If Not isDouble(res) And res <> "" Then res = ""
                Return DB.fDbl(res)

            Case Tipo.NumericoIIIIIIID
                ' "1234" becomes "123.4" before DB.fNum.
                res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    res = res.Substring(0, res.Length - 1) & "." & res.Substring(res.Length - 1, 1)
                End If
                Return DB.fNum(res)
            Case Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali Then res = RimuoviZeroIniziale(res, -1)
                If res <> "" Then
                    ' "12345" becomes "123.45" before DB.fNum.
                    res = res.Substring(0, res.Length - 2) & "." & res.Substring(res.Length - 2, 2)
                End If
                Return DB.fNum(res)

            Case Else
                Throw New NotImplementedException : End Select
    End Function
    Function OttieniValore(ByVal str As String) As String
        ' Raw trimmed slice with no offset, empty-value list or type handling; InizioCampo and
        ' Lunghezza must lie within str.
        Dim res As String = str.Substring(InizioCampo, Lunghezza).Trim
        Return res

    End Function

    Sub New(ByVal pNome As String, ByVal pTipo As Tipo, Optional ByVal pInizioCampo As Integer = -1, _
            Optional ByVal pLunghezza As Integer = -1, Optional ByVal pRimuoviZeroIniziali As Boolean = True, _
            Optional ByVal pVuotoSeValori As String() = Nothing, _
            Optional ByVal pPadChar As String = "", _
            Optional ByVal pPadLeftLenght As Integer() = Nothing, _
            Optional ByVal pNomeDataBase As String = "", _
            Optional ByVal pIgnoraOffset As Boolean = True, _
            Optional ByVal pStringaAttivante As String = "")
        ' Each argument is stored in its property without checks. Leading-zero removal and offset
        ' ignoring default to on, and start and length default to -1.
        Me.Nome = pNome
        Me.TipoDato = pTipo
        Me.InizioCampo = pInizioCampo
        Me.Lunghezza = pLunghezza
        Me.RimuoviZeroIniziali = pRimuoviZeroIniziali
        Me.VuotoSeValori = pVuotoSeValori
        Me.PadChar = pPadChar
        Me.PadLeftLenght = pPadLeftLenght
        Me.NomeDatabase = pNomeDataBase
        Me.IgnoraOffset = pIgnoraOffset
        Me.StringaAttivante = pStringaAttivante
    End Sub
    Function CampoAttivo(ByVal pStringaAttivante As String) As Boolean
        ' An empty StringaAttivante means the field is always active.
        If Me.StringaAttivante = "" Then Return True
        ' The stored value is lowercased but the argument is compared as given, so an argument
        ' with upper-case letters does not match.
        If CStr(Me.StringaAttivante.ToLower) = pStringaAttivante Then Return True
        Return False
    End Function
    Public Enum Tipo
        Numerico
        Alfanumerico
        AlfanumericoRimuoviZeroSpazioFinale
        AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
        Data
        DataAmericana
        DataGGMMAAAA
        NumericoIIIIIIIDD
        NumericoIIIIIIIDDD
        NumericoIIIIIIID
        DataAAMMGG
        DataAAAAMMGG
        AlfanumericoRimuoviPrefissoSuffisso
        Decimale
        NumericoVirgola
        NumericoIIIDDD
        DataGGMMAA
    End Enum
End Class
