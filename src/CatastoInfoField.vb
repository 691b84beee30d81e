''' <summary>
''' Describes one field of a record and turns its raw text into a value for the database through
''' Dichiarazioni.DB. OttieniValoreDB cuts the field out of a fixed-width line by character position
''' and length. OttieniValorePosizionaleDB picks it out of a separator-delimited line by field
''' index. FormattaValoreDB works on a value that has already been extracted. All three branch on
''' TipoDato: text is cleaned and passed to fStr, date layouts are rebuilt as day/month/year strings
''' for fDate (or fDateCmp when confronto is True), and implied-decimal numbers get a point inserted
''' before fNum. The three methods only read the settings, so one instance can serve many lines.
''' </summary>
Public Class CatastoInfoField

    Private mNome As String
    Private mNomeDatabase As String
    Private mLunghezza As Integer
    Private mInizioCampo As Integer
    Private mRimuoviZeroIniziali As Boolean
    Private mEseguiTrim As Boolean
    Private mTipoDato As Tipo
    Private mVuotoSeValori As String()
    Private mInizioCampiRipetuti As Boolean
    Private mNumeroCampiRipetuti As Integer
    Private mNumeroRipetizioni As Integer
    Private mSostituisciCoppie As String()
    Private mIgnoraOffset As Boolean

    Public Property Nome As String
        Get
            Return mNome
        End Get
        Set(ByVal value As String)
            mNome = value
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

    ''' <summary>
    ''' Used only by OttieniValoreDB, as the number of characters taken from the line.
    ''' </summary>
    Public Property Lunghezza As Integer
        Get
            Return mLunghezza
        End Get
        Set(ByVal value As Integer)
            mLunghezza = value
        End Set
    End Property

    ''' <summary>
    ''' OttieniValoreDB reads this as a zero-based character position. OttieniValorePosizionaleDB
    ''' reads it as a zero-based index into the split fields.
    ''' </summary>
    Public Property InizioCampo As Integer
        Get
            Return mInizioCampo
        End Get
        Set(ByVal value As Integer)
            mInizioCampo = value
        End Set
    End Property

    ''' <summary>
    ''' Se il dato va riportato senza gli zeri iniziali
    ''' N.B. Non si mette trim perchè può essere un dato che inizia per 0 e deve essere preso intero
    ''' </summary>
    Public Property RimuoviZeroIniziali As Boolean
        Get
            Return mRimuoviZeroIniziali
        End Get
        Set(ByVal value As Boolean)
            mRimuoviZeroIniziali = value
        End Set
    End Property

    ''' <summary>
    ''' Only OttieniValorePosizionaleDB consults this flag. OttieniValoreDB always trims what it
    ''' cuts out.
    ''' </summary>
    Public Property EseguiTrim As Boolean
        Get
            Return mEseguiTrim
        End Get
        Set(ByVal value As Boolean)
            mEseguiTrim = value
        End Set
    End Property

    Enum Tipo
        Numerico = 0
        Alfanumerico = 1
        AlfanumericoRimuoviZeroSpazioFinale = 2
        AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri = 3
        Data = 4
        DataGGMMAAAA = 5
        DataGGMMAA = 6
        NumericoIIIIIIIDD = 7
        NumericoIIIIIIIDDD = 8
        NumericoIIIIIIID = 9
        DataAAMMGG = 10
        DataAAAAMMGG = 11
    End Enum

    Public Property TipoDato As Tipo
        Get
            Return mTipoDato
        End Get
        Set(ByVal value As Tipo)
            mTipoDato = value
        End Set
    End Property

    ''' <summary>
    ''' E' il dato che se è un campo compilato con tutti valori minori di questo, viene considerato come vuoto
    ''' </summary>
    Public Property VuotoSeValori As String()
        Get
            Return mVuotoSeValori
        End Get
        Set(ByVal value As String())
            mVuotoSeValori = value
        End Set
    End Property

    ''' <summary>
    ''' Se il campo è attributo o misura, ogni linea prevede che alcuni campi inizino con più attributi ci potrebbero essere dei valori iniziali ripetuti
    ''' </summary>
    Public Property InizioCampiRipetuti As Boolean
        Get
            Return mInizioCampiRipetuti
        End Get
        Set(ByVal value As Boolean)
            mInizioCampiRipetuti = value
        End Set
    End Property

    Public Property NumeroCampiRipetuti As Integer
        Get
            Return mNumeroCampiRipetuti
        End Get
        Set(ByVal value As Integer)
            mNumeroCampiRipetuti = value
        End Set
    End Property

    ''' <summary>
    ''' Nel caso in cui si hanno in una riga più elementi separati dal carattere trovato selezionato, consente di indicare quante volte il campo viene ripetuto
    ''' </summary>
    Public Property NumeroRipetizioni As Integer
        Get
            Return mNumeroRipetizioni
        End Get
        Set(ByVal value As Integer)
            mNumeroRipetizioni = value
        End Set
    End Property


    ''' <summary>
    ''' Permette di dire che determinate coppie di caratteri devono essere 
    ''' </summary>
    Public Property SostituisciCoppie As String()
        Get
            Return mSostituisciCoppie
        End Get
        Set(ByVal value As String())
            mSostituisciCoppie = value
        End Set
    End Property

    ''' <summary>
    ''' L'implementazione di un parametro offeset è una grossa perdita di tempo, risulta universalmente più veloce e meno soggetto ad errori
    ''' modificare a mano eventuali lunghezze e posizioni che fare un algoritmo per tutta la procedura di dichiarazione
    ''' </summary>
    Public Property IgnoraOffset As Boolean
        Get
            Return mIgnoraOffset
        End Get
        Set(ByVal value As Boolean)
            mIgnoraOffset = value
        End Set
    End Property

    ''' <summary>
    ''' Cuts Lunghezza characters starting at offset + InizioCampo, so the line must be long enough
    ''' or Substring throws. The cut is always trimmed. Types with no branch here, DataGGMMAA
    ''' excepted, DataAAAAMMGG included, reach Case Else and throw NotImplementedException.
    ''' </summary>
    Public Function OttieniValoreDB(ByVal str As String, Optional ByVal confronto As Boolean = False, Optional ByVal offset As Integer = 0) As String
        If IgnoraOffset = True Then offset = 0
        Dim valore = str.Substring(offset + InizioCampo, Lunghezza).Trim()
        Dim anno As String, mese As String, giorno As String, ggcorr As String, mmcorr As String, aaacorr As String
        Dim aacorr As String
        Select Case TipoDato
            Case CatastoInfoField.Tipo.Alfanumerico, CatastoInfoField.Tipo.AlfanumericoRimuoviZeroSpazioFinale, CatastoInfoField.Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                If TipoDato = CatastoInfoField.Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    valore = Fn.RimuoviZeroSpazioFinale(valore)
                End If
                ' Replace works on non-overlapping pairs, so one pass turns three spaces into two.
                ' The loop repeats until only single spaces remain: "a   b" becomes "a  b", then
                ' "a b".
                If TipoDato = CatastoInfoField.Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then While valore.Contains("  ") : valore = valore.Replace("  ", " ") : End While

                Return Dichiarazioni.DB.fStr(valore)
            Case CatastoInfoField.Tipo.Data
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataAAMMGG
                If valore = "000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    ' The result is built as characters 4-5, then 2-3, then "20" plus characters
                    ' 0-1. For example, "230715" gives "15/07/2023", and every year lands in the
                    ' 2000s.
                    giorno = valore.Substring(2, 2)
                    mese = valore.Substring(4, 2)
                    anno = "20" & valore.Substring(0, 2)

                    valore = mese & "/" & giorno & "/" & anno
                End If

                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataGGMMAAAA
                If valore = "00000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    ggcorr = valore.Substring(0, 2)
                    mmcorr = valore.Substring(2, 2)
                    aaacorr = valore.Substring(4, 4)

                    ' A zero day or month becomes 01, so "00032021" gives "01/03/2021".
                    If ggcorr = "00" Then ggcorr = "01"
                    If mmcorr = "00" Then mmcorr = "01"
                    valore = ggcorr & "/" & mmcorr & "/" & aaacorr
                End If

                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)

            Case CatastoInfoField.Tipo.DataGGMMAA
                If valore = "000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    ggcorr = valore.Substring(0, 2)
                    mmcorr = valore.Substring(2, 2)
                    ' Only the two-digit year is read, and "20" is prefixed: "150723" gives
                    ' "15/07/2023".
                    aacorr = "20" & valore.Substring(4, 2)
                    If ggcorr = "00" Then ggcorr = "01"
                    If mmcorr = "00" Then mmcorr = "01"
                    valore = ggcorr & "/" & mmcorr & "/" & aacorr
                End If
                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.Numerico
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                ' The IsLong check runs before commas become points. The positional method
                ' converts first and then checks with isDouble.
                If (Fn.IsLong(valore) = False And valore <> "") Then valore = ""
                ''19/07/2007 se il campo è numerico, devo fare attenzione a sostituire , con . visto che se length = 0 è un 0
                valore = valore.Replace(",", ".")
                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIID
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                ' The last character becomes the decimal: "125" gives "12.5", and a one-character
                ' "5" gives ".5" because the integer part is empty.
                If (valore <> "") Then valore = valore.Substring(0, valore.Length - 1) & "." & valore.Substring(valore.Length - 1, 1)
                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIIDD
                ' Padding to three characters happens only when RimuoviZeroIniziali is True. With
                ' the flag off, the trimmed value needs at least two characters for the split that
                ' follows. With padding, "5" becomes "005" and then "0.05".
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1).PadLeft(3, "0"c)
                If (valore <> "") Then valore = valore.Substring(0, valore.Length - 2) & "." & valore.Substring(valore.Length - 2, 2)
                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIIDDD
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                ' Padding to four keeps at least one integer digit before the three decimals: "5"
                ' becomes "0005" and then "0.005".
                If valore <> "" AndAlso valore.Length < 4 Then valore = valore.PadLeft(4, "0"c)
                If (valore <> "") Then valore = valore.Substring(0, valore.Length - 3) & "." & valore.Substring(valore.Length - 3, 3)
                Return Dichiarazioni.DB.fNum(valore)


            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' Unlike the other two methods, this does no cutting, splitting or trimming of its own; the
    ''' caller passes the value already isolated. NumericoIIIIIIIDDD and DataGGMMAA have no branch
    ''' here and throw NotImplementedException.
    ''' </summary>
    Public Function FormattaValoreDB(ByVal valore As String, Optional ByVal confronto As Boolean = False, Optional ByVal carPrefisso As String = "", Optional ByVal carPostFisso As String = "") As String
        Dim anno As String, mese As String, giorno As String, ggcorr As String, mmcorr As String, aaacorr As String
        Select Case TipoDato
            Case CatastoInfoField.Tipo.Alfanumerico, CatastoInfoField.Tipo.AlfanumericoRimuoviZeroSpazioFinale, CatastoInfoField.Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                If TipoDato = CatastoInfoField.Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    valore = Fn.RimuoviZeroSpazioFinale(valore)
                End If
                If TipoDato = CatastoInfoField.Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then While valore.Contains("  ") : valore = valore.Replace("  ", " ") : End While

                Return Dichiarazioni.DB.fStr(valore)
            Case CatastoInfoField.Tipo.Data
                ' Accepts dotted dates and drops anything after ten characters, such as a time
                ' part: "15.07.2023 10:30" becomes "15/07/2023".
                valore = valore.Replace(".", "/")
                If valore.Length > 10 Then valore = valore.Substring(0, 10)
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataAAMMGG
                If valore = "000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    giorno = valore.Substring(2, 2)
                    mese = valore.Substring(4, 2)
                    anno = "20" & valore.Substring(0, 2)

                    valore = mese & "/" & giorno & "/" & anno
                End If
                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataAAAAMMGG
                If valore = "00000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    ' The result takes characters 6-7, then 4-5, then 0-3, so "20230715" gives
                    ' "15/07/2023".
                    giorno = valore.Substring(4, 2)
                    mese = valore.Substring(6, 2)
                    anno = valore.Substring(0, 4)

                    valore = mese & "/" & giorno & "/" & anno
                End If

                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataGGMMAAAA
                If valore = "00000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    ggcorr = valore.Substring(0, 2)
                    mmcorr = valore.Substring(2, 2)
                    aaacorr = valore.Substring(4, 4)

                    If ggcorr = "00" Then ggcorr = "01"
                    If mmcorr = "00" Then mmcorr = "01"
                    valore = ggcorr & "/" & mmcorr & "/" & aaacorr
                End If

                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.Numerico
                ' Here the trim happens only together with leading-zero removal. A value passed in
                ' with spaces and the flag off goes to IsLong untrimmed.
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1).Trim()
                If (Fn.IsLong(valore) = False And valore <> "") Then valore = ""
                ''19/07/2007 se il campo è numerico, devo fare attenzione a sostituire , con . visto che se length = 0 è un 0
                valore = valore.Replace(",", ".")
                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIID
                ' In this method the zero stripping for NumericoIIIIIIID ignores the
                ' RimuoviZeroIniziali flag.
                valore = Fn.RimuoviZeroIniziale(valore, -1)
                If (valore <> "") Then valore = valore.Substring(0, valore.Length - 1) & "." & valore.Substring(valore.Length - 1, 1)
                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                ' "7" is padded to "007" and becomes "0.07", so the two-decimal split always has
                ' an integer digit.
                If valore <> "" AndAlso valore.Length < 3 Then valore = valore.PadLeft(3, "0"c)
                If (valore <> "") Then valore = valore.Substring(0, valore.Length - 2) & "." & valore.Substring(valore.Length - 2, 2)
                Return Dichiarazioni.DB.fNum(valore)


            Case Else
                Throw New NotImplementedException
        End Select
    End Function
    'questa funzione torna valori di campi scritti in posizione 
    Public Function OttieniValorePosizionaleDB(ByVal str As String, Optional ByVal confronto As Boolean = False, Optional ByVal separatore As String = "|", Optional ByVal numeroRipetizione As Integer = 0, Optional ByVal numeroCampi As Integer = 1, Optional ByRef terminatiCampi As Boolean = False) As String
        Dim anno As String, mese As String, giorno As String, ggcorr As String, mmcorr As String, aaacorr As String
        Dim valore As String
        Dim appo As String
        Dim matrice = str.Split(separatore)
        Dim posiz As Integer
        ' The groups are numeroCampi fields wide. For example, InizioCampo 2, numeroCampi 3 and
        ' numeroRipetizione 1 give index 5, meaning the same field in the second group.
        posiz = InizioCampo + (numeroCampi * numeroRipetizione)
        ' Running past the last element is not an error. It yields an empty value and sets the
        ' ByRef terminatiCampi to True, so a caller looping over repetitions can stop. The flag is
        ' never set back to False here, so the caller's variable keeps any earlier True.
        If matrice.Length <= posiz Then
            valore = ""
            terminatiCampi = True
        Else
            valore = matrice(posiz)
            If EseguiTrim Then valore = valore.Trim
        End If

        If Not VuotoSeValori Is Nothing Then
            For Each appo In VuotoSeValori
                If appo = valore Then valore = "" : Exit For
            Next
        End If

        'sono 2 liste di sostituzione, perchè nel caso in ci cerca su A, poi su B, la lista non funzionarebbe correttamente
        If Not Me.SostituisciCoppie Is Nothing Then
            ' Pairs are applied in order on the running result, so later pairs see earlier
            ' replacements. For example, {"A","B","B","C"} turns "A" into "C". The substitution
            ' also runs before the type-specific formatting below.
            For i = 0 To SostituisciCoppie.Length - 1 Step 2
                valore = valore.Replace(SostituisciCoppie(i), SostituisciCoppie(i + 1))
            Next
        End If

        Select Case TipoDato
            Case CatastoInfoField.Tipo.Alfanumerico, CatastoInfoField.Tipo.AlfanumericoRimuoviZeroSpazioFinale, CatastoInfoField.Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                If TipoDato = CatastoInfoField.Tipo.AlfanumericoRimuoviZeroSpazioFinale Then
                    valore = Fn.RimuoviZeroSpazioFinale(valore)
                End If
                If TipoDato = CatastoInfoField.Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri Then While valore.Contains("  ") : valore = valore.Replace("  ", " ") : End While
                Return Dichiarazioni.DB.fStr(valore)
            Case CatastoInfoField.Tipo.Data
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataAAMMGG
                If valore = "000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    giorno = valore.Substring(2, 2)
                    mese = valore.Substring(4, 2)
                    anno = "20" & valore.Substring(0, 2)

                    valore = mese & "/" & giorno & "/" & anno
                End If
                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)
            Case CatastoInfoField.Tipo.DataGGMMAAAA
                If valore = "00000000" Then valore = "" 'Tarsu specifica questo caso
                If valore <> "" Then
                    ggcorr = valore.Substring(0, 2)
                    mmcorr = valore.Substring(2, 2)
                    aaacorr = valore.Substring(4, 4)
                    If ggcorr = "00" Then ggcorr = "01"
                    If mmcorr = "00" Then mmcorr = "01"
                    valore = ggcorr & "/" & mmcorr & "/" & aaacorr
                End If

                If confronto Then Return CStr(Dichiarazioni.DB.fDateCmp(valore))
                Return Dichiarazioni.DB.fDate(valore)

            Case CatastoInfoField.Tipo.Numerico
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1).Trim
                ''19/07/2007 se il campo è numerico, devo fare attenzione a sostituire , con . visto che se length = 0 è un 0
                valore = valore.Replace(",", ".")
                If (Fn.isDouble(valore) = False And valore <> "") Then valore = ""

                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIID
                valore = Fn.RimuoviZeroIniziale(valore, -1)
                If (valore <> "") Then
                    ' Padding to two keeps an integer digit: "5" becomes "05" and then "0.5".
                    ' Leading zeros are removed here regardless of RimuoviZeroIniziali.
                    If valore.Length < 2 Then valore = valore.PadLeft(2, "0"c)
                    valore = valore.Substring(0, valore.Length - 1) & "." & valore.Substring(valore.Length - 1, 1)
                End If
                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIIDD
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                If (valore <> "") Then
                    If valore.Length < 3 Then valore = valore.PadLeft(3, "0"c)

                    valore = valore.Substring(0, valore.Length - 2) & "." & valore.Substring(valore.Length - 2, 2)
                End If

                Return Dichiarazioni.DB.fNum(valore)
            Case CatastoInfoField.Tipo.NumericoIIIIIIIDDD
                If RimuoviZeroIniziali = True Then valore = Fn.RimuoviZeroIniziale(valore, -1)
                If (valore <> "") Then
                    If valore.Length < 4 Then valore = valore.PadLeft(4, "0"c)
                    valore = valore.Substring(0, valore.Length - 3) & "." & valore.Substring(valore.Length - 3, 3)
                End If

                Return Dichiarazioni.DB.fNum(valore)

            Case Else
                Throw New NotImplementedException
        End Select
    End Function

    ''' <summary>
    ''' The defaults turn on leading-zero removal, trimming and IgnoraOffset. Fields with no
    ''' matching argument are simply stored as given.
    ''' </summary>
    Public Sub New(ByVal pNome As String, ByVal pTipo As Tipo, ByVal pInizioCampo As Integer, ByVal pLunghezza As Integer, Optional ByVal pRimuoviZeroIniziali As Boolean = True, Optional ByVal pValoriSeNulli As String() = Nothing, Optional ByVal EseguiTrim As Boolean = True, Optional ByVal pIniziCampiRipetuti As Boolean = False, Optional ByVal pNumeroCampiRipetuti As Integer = 1, Optional ByVal pNumeroRipetizioni As Integer = 1, Optional ByVal psostituisciCoppie As String() = Nothing, Optional ByVal pNomeDataBase As String = "", Optional ByVal pIgnoraOffset As Boolean = True)
        Nome = pNome
        TipoDato = pTipo
        InizioCampo = pInizioCampo
        Lunghezza = pLunghezza
        RimuoviZeroIniziali = pRimuoviZeroIniziali
        VuotoSeValori = pValoriSeNulli
        ' The parameter shares its name with the property, so Me. is needed. Without it the
        ' parameter would be assigned to itself.
        Me.EseguiTrim = EseguiTrim
        Me.InizioCampiRipetuti = pIniziCampiRipetuti
        Me.NumeroCampiRipetuti = pNumeroCampiRipetuti
        Me.NumeroRipetizioni = pNumeroRipetizioni
        SostituisciCoppie = psostituisciCoppie
        NomeDatabase = pNomeDataBase
        Me.IgnoraOffset = pIgnoraOffset
    End Sub
    
End Class
