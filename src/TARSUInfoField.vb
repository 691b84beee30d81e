''' <summary>
''' Describes one field of an incoming record and turns its raw text into a string produced by the
''' DB and Dichiarazioni.DB helpers (fStr, fDate, fDateCmp, fNum, fDbl). There are three entry
''' points. OttieniValoreDB cuts the field out of a fixed-width line by character position.
''' OttieniValorePosizionaleDB splits a delimited line and takes the element at index InizioCampo.
''' FormattaValoreDB works on a value that has already been isolated. The two extraction methods
''' trim the text and blank any value listed in VuotoSeValori, and then all three branch on TipoDato
''' to reshape numbers and dates. Every setting comes from the constructor and is only read
''' afterwards, so the three methods share no state beyond these properties.
''' </summary>
Public Class TARSUInfoField

  Private mNome As String
  Private mLunghezza As Integer
  ''' <summary>
  ''' Holds a zero-based character position for OttieniValoreDB and a zero-based element index for
  ''' OttieniValorePosizionaleDB.
  ''' </summary>
  Private mInizioCampo As Integer
  Private mRimuoviZeroIniziali As Boolean
  Private mTipoDato As Tipo
  ''' <summary>
  ''' After trimming, a value exactly equal to any entry becomes empty, so entries must be written
  ''' without surrounding spaces. Nothing turns this check off.
  ''' </summary>
  Private mVuotoSeValori As String()
  ''' <summary>
  ''' Only its first character is used, through CChar. An empty string turns left padding off.
  ''' </summary>
  Private mPadChar As String
  ''' <summary>
  ''' Candidate widths are checked in array order, and the first one at least as long as the value
  ''' is used. It must not be Nothing when PadChar is non-empty and an alphanumeric value reaches
  ''' FormattaValoreDB.
  ''' </summary>
  Private mPadLeftLenght As Integer()
  Private mNomeDatabase As String
  ''' <summary>
  ''' Read only by OttieniValoreDB. The constructor defaults it to True, so the offset argument is
  ''' ignored unless this is set to False.
  ''' </summary>
  Private mIgnoraOffset As Boolean

  Public Property Nome As String
    Get
      Return mNome
    End Get
    Set(value As String)
      mNome = value
    End Set
  End Property

  Public Property Lunghezza As Integer
    Get
      Return mLunghezza
    End Get
    Set(value As Integer)
      mLunghezza = value
    End Set
  End Property

  Public Property InizioCampo As Integer
    Get
      Return mInizioCampo
    End Get
    Set(value As Integer)
      mInizioCampo = value
    End Set
  End Property

  ''' <summary>
  ''' Permette di togliere gli zeri davanti prima di inserire il carattere nel db
  ''' </summary>
  Public Property RimuoviZeroIniziali As Boolean
    Get
      Return mRimuoviZeroIniziali
    End Get
    Set(value As Boolean)
      mRimuoviZeroIniziali = value
    End Set
  End Property

  Public Property TipoDato As Tipo
    Get
      Return mTipoDato
    End Get
    Set(value As Tipo)
      mTipoDato = value
    End Set
  End Property

  Public Property VuotoSeValori As String()
    Get
      Return mVuotoSeValori
    End Get
    Set(value As String())
      mVuotoSeValori = value
    End Set
  End Property

  ''' <summary>
  ''' String da usare come carattere di padding
  ''' </summary>
  Public Property PadChar As String
    Get
      Return mPadChar
    End Get
    Set(value As String)
      mPadChar = value
    End Set
  End Property

  Public Property PadLeftLenght As Integer()
    Get
      Return mPadLeftLenght
    End Get
    Set(value As Integer())
      mPadLeftLenght = value
    End Set
  End Property

  Public Property NomeDatabase As String
    Get
      Return mNomeDatabase
    End Get
    Set(value As String)
      mNomeDatabase = value
    End Set
  End Property

  ''' <summary>
  ''' Se true, non utilizza l'offset per la lettura dei posizionali
  ''' </summary>
  Public Property IgnoraOffset As Boolean
    Get
      Return mIgnoraOffset
    End Get
    Set(value As Boolean)
      mIgnoraOffset = value
    End Set
  End Property

  ''' <summary>
  ''' Types are not handled the same way by each method. Neither extraction method handles
  ''' DataAmericana, Decimale or AlfanumericoRimuoviPrefissoSuffisso. OttieniValorePosizionaleDB
  ''' also lacks DataAAAAMMGG, and FormattaValoreDB lacks NumericoIIIIIIIDDD. Any unhandled type
  ''' raises NotImplementedException.
  ''' </summary>
  Public Enum Tipo
    Numerico
    Alfanumerico
    AlfanumericoRimuoviZeroSpazioFinale
    AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
    Data
    DataAmericana
    DataGGMMAAAA
    ''' <summary>
    ''' The count of trailing D letters is the number of implied decimal digits. A decimal point is
    ''' inserted that many characters from the right, so "12345" becomes "123.45".
    ''' </summary>
    NumericoIIIIIIIDD
    NumericoIIIIIIIDDD
    NumericoIIIIIIID
    DataAAMMGG
    DataAAAAMMGG
    AlfanumericoRimuoviPrefissoSuffisso
    ''' <summary>
    ''' da mettere uno spazio tra i due numeri decimali. Esempio: 0,51 deve essere salvato come 0 51 
    ''' </summary>
    Decimale

  End Enum


  ''' <summary>
  ''' Extracts the characters at InizioCampo, moved by offset unless IgnoraOffset is set, over
  ''' Lunghezza characters. It trims them, applies VuotoSeValori, and converts the result according
  ''' to TipoDato. When confronto is True, date types go through fDateCmp instead of fDate.
  ''' </summary>
  Public Function OttieniValoreDB(str As String, Optional confronto As Boolean = False, Optional offset As Integer = 0) As String

    ' InizioCampo (moved by offset unless IgnoraOffset is set) is zero-based here, and the line must
    ' hold at least that start + Lunghezza characters or Substring throws. The constructor's -1
    ' defaults always throw on this path.
    Dim res As String = str.Substring(If(Me.IgnoraOffset, InizioCampo, InizioCampo + offset), Lunghezza).Trim()

    ' This runs before any type handling, so a listed placeholder such as a string of zeros
    ' reaches the helpers as an empty string.
    If (Me.VuotoSeValori IsNot Nothing) Then
      For Each v As String In Me.VuotoSeValori
        If (v = res) Then
          res = ""
          Exit For
        End If
      Next
    End If

    Select Case Me.TipoDato
      Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (Me.TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale) Then
          res = Fn.RimuoviZeroSpazioFinale(res)
        End If
        If (Me.TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri) Then
          ' One Replace pass can leave double spaces behind, because three spaces become two. The
          ' loop repeats until none are left, so four spaces become two and then one.
          While (res.Contains("  "))
            res = res.Replace("  ", " ")
          End While
        End If
        Return DB.fStr(res)
      Case Tipo.Data
        ' Both all-zero date forms are sent as an empty string. Any other text is passed on
        ' unchanged.
        If (res = "00000000" Or res = "00/00/0000") Then
          Return DB.fDate("")
        End If
        Return DB.fDate(res)
      ' The year is two digits with the century fixed at 20, so "240315" becomes "15/03/2024". A
      ' non-empty value shorter than 6 characters makes Substring throw.
      Case Tipo.DataAAMMGG

        If res = "000000" Then res = ""

        If (res <> "") Then
          Dim mese As String = res.Substring(2, 2)
          Dim giorno As String = res.Substring(4, 2)
          Dim anno As String = "20" & res.Substring(0, 2)
          res = giorno & "/" & mese & "/" & anno
        End If

        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(res)
        Else
          Return Dichiarazioni.DB.fDate(res)
        End If

      ' A zero day or month is replaced with 01, so "00052023" becomes "01/05/2023". A non-empty
      ' value needs at least 8 characters.
      Case Tipo.DataGGMMAAAA
        If res = "00000000" Then res = ""

        If (res <> "") Then
          Dim giorno As String = res.Substring(0, 2)
          Dim mese As String = res.Substring(2, 2)
          Dim anno As String = res.Substring(4, 4)

          If (giorno = "00") Then giorno = "01"
          If (mese = "00") Then mese = "01"
          res = giorno & "/" & mese & "/" & anno
        End If

        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(res)
        Else
          Return Dichiarazioni.DB.fDate(res)
        End If


      ' Only a zero day is replaced here, so "20230500" becomes "01/05/2023", while a zero month
      ' is kept as "00".
      Case Tipo.DataAAAAMMGG
        If (res = "00000000") Then res = ""

        If (res <> "") Then
          Dim mese As String = res.Substring(4, 2)
          Dim giorno As String = res.Substring(6, 2)
          Dim anno As String = res.Substring(0, 4)

          If (giorno = "00") Then giorno = "01"
          res = giorno & "/" & mese & "/" & anno
        End If

        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(res)
        Else
          Return Dichiarazioni.DB.fDate(res)
        End If



      Case Tipo.Numerico
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        ' Any value that Fn.IsLong rejects is blanked, so the comma replacement below only acts on
        ' values that passed that test.
        If Not (Fn.IsLong(res)) And Not (res = "") Then
          res = ""
        End If
        res = res.Replace(",", ".")
        Return DB.fNum(res)
      ' One implied decimal digit, so "1234" becomes "123.4". This path adds no padding.
      Case Tipo.NumericoIIIIIIID
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (res <> "") Then
          res = res.Substring(0, res.Length - 1) & "." & res.Substring(res.Length - 1, 1)
        End If
        Return DB.fNum(res)

      Case Tipo.NumericoIIIIIIIDD
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (res <> "") Then
          ' A short value is padded to three digits, so "7" becomes "007" and then "0.07".
          If (res.Length < 3) Then res = res.PadLeft(3, "0"c)
          res = res.Substring(0, res.Length - 2) & "." & res.Substring(res.Length - 2, 2)
        End If
        Return DB.fNum(res)

      Case Tipo.NumericoIIIIIIIDDD
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (res <> "") Then
          ' With three decimals, "45" is padded to "0045" and becomes "0.045".
          If (res.Length < 4) Then res = res.PadLeft(4, "0"c)
          res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
        End If
        Return DB.fNum(res)

      Case Else
        Throw New NotImplementedException()

    End Select

  End Function

  ''' <summary>
  ''' Splits the line on separatore and takes element InizioCampo. Lunghezza, IgnoraOffset and
  ''' offsets play no part here. A line with too few elements yields an empty value rather than an
  ''' error.
  ''' </summary>
  Public Function OttieniValorePosizionaleDB(str As String, Optional confronto As Boolean = False, Optional separatore As String = "|") As String

    Dim txt As String = str

    Dim arrCampo() As String = txt.Split(separatore)
    Dim res As String = ""

    ' Only a non-negative InizioCampo avoids an index error. With the constructor default of -1
    ' this test is False, and the array read throws.
    If (arrCampo.Length <= Me.InizioCampo) Then
      res = ""
    Else
      res = arrCampo(Me.InizioCampo).Trim()
    End If

    If (Me.VuotoSeValori IsNot Nothing) Then
      For Each v As String In Me.VuotoSeValori
        If (v = res) Then
          res = ""
          Exit For
        End If
      Next
    End If


    Select Case Me.TipoDato
      Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (Me.TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale) Then
          res = Fn.RimuoviZeroSpazioFinale(res)
        End If
        If (Me.TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri) Then
          While (res.Contains("  "))
            res = res.Replace("  ", " ")
          End While
        End If
        Return DB.fStr(res)
      Case Tipo.Data
        ' Unlike OttieniValoreDB, the trimmed text goes straight to DB.fDate with no all-zero
        ' check.
        Return DB.fDate(res)
      Case Tipo.DataAAMMGG

        If res = "000000" Then res = ""


        If (res <> "") Then
          Dim mese As String = res.Substring(2, 2)
          Dim giorno As String = res.Substring(4, 2)
          Dim anno As String = "20" & res.Substring(0, 2)
          res = giorno & "/" & mese & "/" & anno
        End If
        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(res)
        Else
          Return Dichiarazioni.DB.fDate(res)
        End If

      Case Tipo.DataGGMMAAAA
        If res = "00000000" Then res = ""

        If (res <> "") Then
          Dim giorno As String = res.Substring(0, 2)
          Dim mese As String = res.Substring(2, 2)
          Dim anno As String = res.Substring(4, 4)
          If (giorno = "00") Then giorno = "01"
          If (mese = "00") Then mese = "01"
          res = giorno & "/" & mese & "/" & anno
        End If

        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(res)
        Else
          Return Dichiarazioni.DB.fDate(res)
        End If

      Case Tipo.Numerico
        ' Here the test is Fn.isDouble instead of Fn.IsLong, and the text is trimmed again after
        ' the leading zeros are removed.
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1).Trim()
        If Not (Fn.isDouble(res)) And Not (res = "") Then
          res = ""
        End If
        res = res.Replace(",", ".")
        Return DB.fNum(res)
      Case Tipo.NumericoIIIIIIID
        ' Leading zeros are removed whatever RimuoviZeroIniziali says. A single digit is padded to
        ' two, so "5" becomes "05" and then "0.5".
        res = Fn.RimuoviZeroIniziale(res, -1)
        If (res <> "") Then
          If (res.Length < 2) Then res = res.PadLeft(2, "0"c)
          res = res.Substring(0, res.Length - 1) & "." & res.Substring(res.Length - 1, 1)
        End If
        Return DB.fNum(res)

      Case Tipo.NumericoIIIIIIIDD
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (res <> "") Then
          If (res.Length < 3) Then res = res.PadLeft(3, "0"c)
          res = res.Substring(0, res.Length - 2) & "." & res.Substring(res.Length - 2, 2)
        End If
        Return DB.fNum(res)

      Case Tipo.NumericoIIIIIIIDDD
        If (Me.RimuoviZeroIniziali) Then res = Fn.RimuoviZeroIniziale(res, -1)
        If (res <> "") Then
          If (res.Length < 4) Then res = res.PadLeft(4, "0"c)
          res = res.Substring(0, res.Length - 3) & "." & res.Substring(res.Length - 3, 3)
        End If
        Return DB.fNum(res)

      Case Else
        Throw New NotImplementedException()

    End Select

  End Function

  ''' <summary>
  ''' Formats a value the caller has already isolated. It does not trim, and it does not apply
  ''' VuotoSeValori except where the steps below do. carPrefisso and carPostFisso are used only by
  ''' AlfanumericoRimuoviPrefissoSuffisso.
  ''' </summary>
  Public Function FormattaValoreDB(valore As String, Optional confronto As Boolean = False, Optional carPrefisso As String = "", Optional carPostFisso As String = "") As String

    Select Case Me.TipoDato
      Case Tipo.Alfanumerico, Tipo.AlfanumericoRimuoviZeroSpazioFinale, Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri, Tipo.AlfanumericoRimuoviPrefissoSuffisso

        If (Me.RimuoviZeroIniziali) Then valore = Fn.RimuoviZeroIniziale(valore, -1)
        ' Padding comes before the type-specific cleanup. With PadLeftLenght {5, 8} and PadChar
        ' "0", "123" becomes "00123" and "123456" becomes "00123456". A value longer than 8 stays
        ' unchanged.
        If (PadChar <> "") And (valore <> "") Then
          For i As Integer = 0 To PadLeftLenght.Length - 1
            If (valore.Length <= PadLeftLenght(i)) Then
              valore = valore.PadLeft(PadLeftLenght(i), CChar(PadChar))
              Exit For
            End If
          Next
        End If


        If (Me.TipoDato = Tipo.AlfanumericoRimuoviZeroSpazioFinale) Then
          valore = Fn.RimuoviZeroSpazioFinale(valore)
        End If
        If (Me.TipoDato = Tipo.AlfanumericoRimuoviSpazioCentraleSuperiore2Caratteri) Then
          While (valore.Contains("  "))
            valore = valore.Replace("  ", " ")
          End While
        End If
        If (Me.TipoDato = Tipo.AlfanumericoRimuoviPrefissoSuffisso) Then
          ' The comparisons use trimmed strings. With prefix "IT" and suffix "X", " IT123X "
          ' becomes "123". An empty prefix or suffix always matches, and its only effect is to
          ' trim the value.
          If (valore.Trim.StartsWith(carPrefisso.Trim)) Then
            valore = valore.Trim.Substring(carPrefisso.Trim.Length)
          End If
          If (valore.Trim.EndsWith(carPostFisso.Trim)) Then
            valore = valore.Trim.Substring(0, valore.Trim.Length - carPostFisso.Trim.Length).Trim
          End If
        End If

        Return DB.fStr(valore)


      Case Tipo.Data
        ' Dots become slashes, and anything after 10 characters is dropped, so "15.03.2024 10:00"
        ' becomes "15/03/2024".
        valore = valore.Replace(".", "/")
        If (valore.Length > 10) Then
          valore = valore.Substring(0, 10)
        End If
        Return DB.fDate(valore)

      Case Tipo.DataAmericana
        valore = valore.Replace(".", "/")
        If (valore.Length > 10) Then
          valore = valore.Substring(0, 10)
        End If
        ' The first two parts are swapped, so "03/15/2024" becomes "15/03/2024". A value with
        ' fewer than three parts is passed on unchanged.
        Dim arr() As String = valore.Split("/"c)
        If (arr.Length >= 3) Then
          Return DB.fDate(arr(1) & "/" & arr(0) & "/" & arr(2))
        Else
          Return DB.fDate(valore)
        End If

      Case Tipo.DataAAMMGG

        If valore = "000000" Then valore = ""

        If (valore <> "") Then

          Dim mese As String = valore.Substring(2, 2)
          Dim giorno As String = valore.Substring(4, 2)
          Dim anno As String = "20" & valore.Substring(0, 2)

          valore = giorno & "/" & mese & "/" & anno

        End If
        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(valore)
        Else
          Return Dichiarazioni.DB.fDate(valore)
        End If

      ' Unlike the extraction methods, this branch leaves a "00" day as it is.
      Case Tipo.DataAAAAMMGG
        If valore = "00000000" Then valore = ""

        If (valore <> "") Then

          Dim mese As String = valore.Substring(4, 2)
          Dim giorno As String = valore.Substring(6, 2)
          Dim anno As String = valore.Substring(0, 4)

          valore = giorno & "/" & mese & "/" & anno

        End If
        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(valore)
        Else
          Return Dichiarazioni.DB.fDate(valore)
        End If

      Case Tipo.DataGGMMAAAA

        If valore = "00000000" Then valore = ""

        If (valore <> "") Then
          Dim giorno As String = valore.Substring(0, 2)
          Dim mese As String = valore.Substring(2, 2)
          Dim anno As String = valore.Substring(4, 4)

          If (giorno = "00") Then giorno = "01"
          If (mese = "00") Then mese = "01"

          valore = giorno & "/" & mese & "/" & anno
        End If
        If (confronto) Then
          Return Dichiarazioni.DB.fDateCmp(valore)
        Else
          Return Dichiarazioni.DB.fDate(valore)
        End If


      Case Tipo.Numerico
        If (Me.RimuoviZeroIniziali) Then
          valore = Fn.RimuoviZeroIniziale(valore, -1).Trim
        End If
        If Not (Fn.IsLong(valore)) And Not (valore = "") Then
          valore = ""
        End If
        valore = valore.Replace(",", ".")
        Return DB.fNum(valore)


      ' The comma is replaced before the isDouble test, so "0,51" is checked as "0.51". The result
      ' goes through DB.fDbl, not fNum.
      Case Tipo.Decimale
        If (Me.RimuoviZeroIniziali) Then
          valore = Fn.RimuoviZeroIniziale(valore, -1).Trim
        End If
        valore = valore.Replace(",", ".")
        If Not (Fn.isDouble(valore)) And Not (valore = "") Then
          valore = ""
        End If

        Return DB.fDbl(valore)


      ' Leading zeros are removed whatever RimuoviZeroIniziali says, and the last digit becomes
      ' the decimal, so "00123" becomes "12.3".
      Case Tipo.NumericoIIIIIIID
        valore = Fn.RimuoviZeroIniziale(valore, -1)
        If (valore <> "") Then
          valore = valore.Substring(0, valore.Length - 1) & "." & valore.Substring(valore.Length - 1, 1)
        End If
        Return DB.fNum(valore)

      Case Tipo.NumericoIIIIIIIDD
        If (Me.RimuoviZeroIniziali) Then valore = Fn.RimuoviZeroIniziale(valore, -1)
        If (valore <> "") Then
          If (valore.Length < 3) Then valore = valore.PadLeft(3, "0"c)
          valore = valore.Substring(0, valore.Length - 2) & "." & valore.Substring(valore.Length - 2, 2)
        End If
        Return DB.fNum(valore)

      Case Else
        Throw New NotImplementedException()
    End Select

  End Function

  ''' <summary>
  ''' Only the name and type are required. The -1 defaults for position and length must be replaced
  ''' before either extraction method is used. RimuoviZeroIniziali and IgnoraOffset both default to
  ''' True.
  ''' </summary>
  Public Sub New(pNome As String, pTipo As Tipo,
                 Optional pInizioCampo As Integer = -1, Optional pLunghezza As Integer = -1,
                 Optional pRimuoviZeroIniziali As Boolean = True,
                 Optional pVuotoSeValori As String() = Nothing,
                 Optional pPadChar As String = "",
                 Optional pPadLeftLenght As Integer() = Nothing,
                 Optional pNomeDataBase As String = "",
                 Optional pIgnoraOffset As Boolean = True)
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
  End Sub

End Class
