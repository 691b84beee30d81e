''' <summary>
''' Describes one named field of a record and turns its raw text into a value for the database
''' layer. OttieniValoreDB cuts Lunghezza characters at the zero-based offset InizioCampo of a
''' fixed-width line. OttieniValorePosizionaleDB splits a delimited line and takes the column at
''' index InizioCampo, so the same property is a character offset in one method and a column index
''' in the other. Both then branch on TipoDato to clean text, rebuild dates as day/month/year text
''' or insert an implied decimal point, and pass the result to a Dichiarazioni.DB call. The
''' constructor sets every property, and Lunghezza defaults to -1, so a field built without a length
''' suits only the positional method, which never reads Lunghezza.
''' </summary>
Public Class DocfaInfoField
    Private mNome As String
    Public Property Nome() As String
        Get
            Return mNome
        End Get
        Set(ByVal Value As String)
            mNome = Value
        End Set
    End Property

    ''' <summary>
    ''' Character count cut from the line by OttieniValoreDB; OttieniValorePosizionaleDB ignores it.
    ''' </summary>
    Private mLunghezza As Integer
    Public Property Lunghezza() As Integer
        Get
            Return mLunghezza
        End Get
        Set(ByVal Value As Integer)
            mLunghezza = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero-based character offset for OttieniValoreDB, but a zero-based column index into the
    ''' split line for OttieniValorePosizionaleDB.
    ''' </summary>
    Private mInizioCampo As Integer
    Public Property InizioCampo() As Integer
        Get
            Return mInizioCampo
        End Get
        Set(ByVal Value As Integer)
            mInizioCampo = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, the alphanumeric and numeric branches pass the value through
    ''' Fn.RimuoviZeroIniziale; the positional NumericoIIIIIIID branch calls it regardless of this
    ''' flag.
    ''' </summary>
    Private mRimuoviZeroIniziali As Boolean
    Public Property RimuoviZeroIniziali() As Boolean
        Get
            Return mRimuoviZeroIniziali
        End Get
        Set(ByVal Value As Boolean)
            mRimuoviZeroIniziali = Value
        End Set
    End Property

    ''' <summary>
    ''' Second argument to Fn.RimuoviZeroIniziale, forwarded only by OttieniValoreDB; the positional
    ''' method calls it with one argument.
    ''' </summary>
    Private mRimuoviZeroLunghezzaMin As Integer
    Public Property RimuoviZeroLunghezzaMin() As Integer
        Get
            Return mRimuoviZeroLunghezzaMin
        End Get
        Set(ByVal Value As Integer)
            mRimuoviZeroLunghezzaMin = Value
        End Set
    End Property

    Private mTipoDato As Tipo
    Public Property TipoDato() As Tipo
        Get
            Return mTipoDato
        End Get
        Set(ByVal Value As Tipo)
            mTipoDato = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects the conversion branch in both Ottieni methods; in the IIIIIIID and IIIIIIIDD kinds
    ''' the last one or two digits are treated as implied decimals.
    ''' </summary>
    Public Enum Tipo
        Numerico
        Alfanumerico
        AlfanumericoRimuoviZeroSpazioFinale
        AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
        Data
        DataGGMMAAAA
        NumericoIIIIIIIDD
        NumericoIIIIIIID
        DataAAMMGG
    End Enum

    Public Function OttieniValoreDB(ByVal str As String, Optional ByVal confronto As Boolean = False) As String
        ' Trimming after the cut keeps padding spaces out of every branch; a line shorter than
        ' InizioCampo + Lunghezza makes Substring throw ArgumentOutOfRangeException.
        Dim val As String = str.Substring(InizioCampo, Lunghezza).Trim
        Dim gg, mm, aaaa As String
        Dim aa As String

        Select Case TipoDato
            Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali Then
                    val = Fn.RimuoviZeroIniziale(val, RimuoviZeroLunghezzaMin)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    val = Fn.RimuoviZeroSpazioFinale(val)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then
                    ' Loops because one Replace pass can leave double spaces: four spaces become
                    ' two, then one, so "A    B" ends as "A B".
                    While val.Contains("  ")

                        val = val.Replace("  ", " ")
                    End While
                End If

                Return Dichiarazioni.DB.fStr(val)
            Case Tipo.Data
                Return Dichiarazioni.DB.fDate(val)
            Case Tipo.DataAAMMGG
                ' An all-zero value means no date; the empty string skips the rebuild and reaches
                ' the DB call as empty.
                If val = "000000" Then val = ""
                If val <> "" Then
                    ' Input is two-digit year, month, day; the year gets a "20" prefix, so year
                    ' digits 99 give 2099. Fewer than six characters make Substring throw.
                    mm = val.Substring(2, 2)
                    gg = val.Substring(4, 2)
                    aa = "20" + val.Substring(0, 2)
                    val = gg & "/" & mm & "/" & aa
                End If
                ' confronto picks fDateCmp instead of fDate; both receive the same day/month/year
                ' string or an empty one.
                If confronto Then Return Dichiarazioni.DB.fDateCmp(val)
                Return Dichiarazioni.DB.fDate(val)
            Case Tipo.DataGGMMAAAA
                If val = "00000000" Then val = ""
                If val <> "" Then
                    gg = val.Substring(0, 2)
                    mm = val.Substring(2, 2)
                    aaaa = val.Substring(4, 4)
                    ' A zero day or month becomes 01, so a value with day 00 and month 07 yields
                    ' day 01 of month 07; the all-zero value was already cleared above.
                    If gg = "00" Then gg = "01"
                    If mm = "00" Then mm = "01"
                    val = gg & "/" & mm & "/" & aaaa
                End If
                If confronto Then Return Dichiarazioni.DB.fDateCmp(val)
                Return Dichiarazioni.DB.fDate(val)
            Case Tipo.Numerico
                If RimuoviZeroIniziali Then
                    val = Fn.RimuoviZeroIniziale(val, RimuoviZeroLunghezzaMin)
                End If
                ' The decimal comma becomes a point first; anything that fails isDouble is passed
                ' to fNum as "".
                val = val.Replace(",", ".")
                If Not Fn.isDouble(val) And Not val = "" Then val = ""
                Return Dichiarazioni.DB.fNum(val)
            Case Tipo.NumericoIIIIIIID
                If RimuoviZeroIniziali Then
                    val = Fn.RimuoviZeroIniziale(val, RimuoviZeroLunghezzaMin)
                End If
                ' One implied decimal: "12345" gives "1234.5", and a single digit "5" gives ".5"
                ' because the integer part is empty.
                If Not val = "" Then
                    val = val.Substring(0, val.Length - 1) & "." & val.Substring(val.Length - 1, 1)
                End If
                Return Dichiarazioni.DB.fNum(val)
            Case Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali Then
                    val = Fn.RimuoviZeroIniziale(val, RimuoviZeroLunghezzaMin)
                End If
                If Not val = "" Then
                    ' The last two digits are decimals: "12345" gives "123.45". A single digit is
                    ' padded with a leading zero first, so "5" gives ".05".
                    val = val.PadLeft(2, "0"c)
                    val = val.Substring(0, val.Length - 2) & "." & val.Substring(val.Length - 2, 2)
                End If
                Return Dichiarazioni.DB.fNum(val)
            Case Else
                ' Every declared Tipo member has a branch, so this is reached only for an integer
                ' cast to Tipo that is outside the enum.
                Throw New NotImplementedException
        End Select
    End Function

    Public Function OttieniValorePosizionaleDB(ByVal str As String, Optional ByVal confronto As Boolean = False, Optional ByVal separatore As String = "|") As String
        Dim strm As String = str
        Dim strArr() As String = strm.Split(separatore)
        Dim val As String
        ' A line with too few columns gives an empty value instead of an index error; the column
        ' text is not trimmed, unlike in OttieniValoreDB.
        If strArr.Length <= InizioCampo Then
            val = ""
        Else
            val = strArr(InizioCampo)
        End If


        Dim gg, mm, aaaa As String
        Dim aa As String

        ' Same branches as OttieniValoreDB, except RimuoviZeroIniziale gets no minimum length,
        ' Numerico trims after zero removal and NumericoIIIIIIID always removes zeros.
        Select Case TipoDato
            Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali Then
                    val = Fn.RimuoviZeroIniziale(val)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    val = Fn.RimuoviZeroSpazioFinale(val)
                End If
                If TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then
                    While val.Contains("  ")

                        val = val.Replace("  ", " ")
                    End While
                End If
                Return Dichiarazioni.DB.fStr(val)
            Case Tipo.Data
                Return Dichiarazioni.DB.fDate(val)
            Case Tipo.DataAAMMGG
                ' The value is untrimmed here, so a column holding "000000" followed by a space is
                ' not taken as empty and goes on to the rebuild.
                If val = "000000" Then val = ""
                If val <> "" Then
                    mm = val.Substring(2, 2)
                    gg = val.Substring(4, 2)
                    aa = "20" + val.Substring(0, 2)
                    val = gg & "/" & mm & "/" & aa
                End If
                If confronto Then Return Dichiarazioni.DB.fDateCmp(val)
                Return Dichiarazioni.DB.fDate(val)
            Case Tipo.DataGGMMAAAA
                If val = "00000000" Then val = ""
                If val <> "" Then
                    gg = val.Substring(0, 2)
                    mm = val.Substring(2, 2)
                    aaaa = val.Substring(4, 4)
                    If gg = "00" Then gg = "01"
                    If mm = "00" Then mm = "01"
                    val = gg & "/" & mm & "/" & aaaa
                End If
                If confronto Then Return Dichiarazioni.DB.fDateCmp(val)
                Return Dichiarazioni.DB.fDate(val)
            Case Tipo.Numerico
                If RimuoviZeroIniziali Then
                    ' Trim runs only when zero removal runs; otherwise surrounding spaces stay and
                    ' the value may then fail isDouble and become empty.
                    val = Fn.RimuoviZeroIniziale(val).Trim
                End If
                val = val.Replace(",", ".")
                If Not Fn.isDouble(val) And Not val = "" Then val = ""
                Return Dichiarazioni.DB.fNum(val)
            Case Tipo.NumericoIIIIIIID
                ' Unlike every other branch, zero removal here ignores RimuoviZeroIniziali.
                val = Fn.RimuoviZeroIniziale(val)
                If Not val = "" Then
                    val = val.Substring(0, val.Length - 1) & "." & val.Substring(val.Length - 1, 1)
                End If
                Return Dichiarazioni.DB.fNum(val)
            Case Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali Then
                    val = Fn.RimuoviZeroIniziale(val)
                End If
                If Not val = "" Then
                    val = val.PadLeft(2, "0"c)
                    val = val.Substring(0, val.Length - 2) & "." & val.Substring(val.Length - 2, 2)
                End If
                Return Dichiarazioni.DB.fNum(val)
            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Defaults: no length (-1), leading-zero removal on, and a minimum length of -1 that only
    ''' OttieniValoreDB forwards.
    ''' </summary>
    Public Sub New(ByVal pNome As String, ByVal pTipo As Tipo, ByVal pInizioCampo As Integer, Optional ByVal pLunghezza As Integer = -1, Optional ByVal pRimuoviZeroIniziali As Boolean = True, Optional ByVal pRimuoviZeroLunghezzaMin As Integer = -1)
        Me.Nome = pNome
        Me.TipoDato = pTipo
        Me.InizioCampo = pInizioCampo
        Me.Lunghezza = pLunghezza
        Me.RimuoviZeroIniziali = pRimuoviZeroIniziali
        Me.RimuoviZeroLunghezzaMin = pRimuoviZeroLunghezzaMin
    End Sub
End Class
