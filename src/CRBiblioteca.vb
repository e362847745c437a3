Imports ADODB
Imports VBLibrary
Imports VBLibrary.VB6Methods
Imports VBLibrary.VB6VariantMethods

''' <summary>
''' Exposed to COM under this ProgId. The only state the class keeps is the date mask set through
''' CR_MascaraData, which the two date-formatting methods read in their mask-based modes; every
''' other method works only on its arguments.
''' </summary>
<System.Runtime.InteropServices.ProgId("LormeRel77.CRBiblioteca")> _
<VB6Object("LormeRel77.CRBiblioteca")> _
Public Class CRBiblioteca
    ''' <summary>
    ''' Date mask stored by CR_MascaraData. When blank, CR_fFormatData falls back to mm/dd/yyyy in
    ''' mode 2 and in unknown modes, and CR_fFormatDataEdit falls back to mm/dd/yyyy in mode 2.
    ''' </summary>
    Private mvarMascara As String = ""

    Public Sub New()
        ' Sets up the VB6 support layer when the object is built, so the Len6, Format6 and other
        ' ...6 helpers called by the methods are ready.
        VisualBasic6_Support.EnsureVB6LibraryInitialization()
    End Sub

    ''' <summary>
    ''' Maps 1 to 12 to the Portuguese month name. Any other number returns "Inválido" at once, so
    ''' the short form never cuts it down. With pFormaCurta only the first three letters are kept;
    ''' for example, 3 gives "Mar".
    ''' </summary>
    Public Function CR_fNomeDoMes(ByVal pMes As Short, ByVal pFormaCurta As Boolean) As String
        On Error Resume Next

        Dim mesExtenso As String = ""

        Select Case pMes
            Case 1
                mesExtenso = "Janeiro"
            Case 2
                mesExtenso = "Fevereiro"
            Case 3
                mesExtenso = "Março"
            Case 4
                mesExtenso = "Abril"
            Case 5
                mesExtenso = "Maio"
            Case 6
                mesExtenso = "Junho"
            Case 7
                mesExtenso = "Julho"
            Case 8
                mesExtenso = "Agosto"
            Case 9
                mesExtenso = "Setembro"
            Case 10
                mesExtenso = "Outubro"
            Case 11
                mesExtenso = "Novembro"
            Case 12
                mesExtenso = "Dezembro"
            Case Else
                mesExtenso = "Inválido"
                Return mesExtenso
        End Select

        If pFormaCurta Then
            mesExtenso = Left(mesExtenso, 3)
        End If

        Return mesExtenso
    End Function

    ''' <summary>
    ''' Walks the name one character at a time and turns each apostrophe into a backtick, so the
    ''' result holds no single quote. Other characters pass unchanged, and an empty name gives an
    ''' empty result.
    ''' </summary>
    Public Function CR_fQuoteEmpNome(ByVal pEmpNome As String) As String
        On Error Resume Next
        Dim x As Short
        Dim quoteEmpNome As String = ""
        Dim letra As String = ""
        For x = 1 To Len6(pEmpNome)
            letra = Mid(pEmpNome, x, 1)
            If letra = "'" Then letra = "`"
            quoteEmpNome = quoteEmpNome + letra
        Next x

        Return quoteEmpNome
    End Function

    ''' <summary>
    ''' A registration number is accepted only if it is non-blank, Val reads a positive number from
    ''' its start, and it is not above 2147483640. For example, "0" fails the Val test.
    ''' </summary>
    Public Function CR_fValidaMatricula(ByVal pMatricula As String) As Boolean
        On Error Resume Next
        Dim matriculaValida As Boolean = False
        If Trim(pMatricula) = "" Then Return matriculaValida
        If Val(pMatricula) <= 0 Then Return matriculaValida
        If CInt(pMatricula) > 2147483640 Then Return matriculaValida
        matriculaValida = True

        Return matriculaValida
    End Function

    ''' <summary>
    ''' Reads the year from the first four characters and the month from the last two. The checks
    ''' run in order and the first one that fails sets the code: blank or Val of 0 gives cr1, a year
    ''' below 1753 gives cr2, and a month outside 1 to 12 (for example, a text ending in "13") gives
    ''' cr3.
    ''' </summary>
    Public Function CR_fValidaCompetencia(ByVal pDtCompet As String) As crEnumValCompetencia
        On Error GoTo L1
        Dim valComp As crEnumValCompetencia = crEnumValCompetencia.cr0CompetValida

        If Trim(pDtCompet) = "" Then
            valComp = crEnumValCompetencia.cr1CompetInvalida
        ElseIf Val(pDtCompet) = 0 Then
            valComp = crEnumValCompetencia.cr1CompetInvalida
        ElseIf CShort(Left(pDtCompet, 4)) < 1753 Then
            valComp = crEnumValCompetencia.cr2CompetAnoInvalido
        ElseIf Val(Right(pDtCompet, 2)) < 1 Or Val(Right(pDtCompet, 2)) > 12 Then
            valComp = crEnumValCompetencia.cr3CompetMesInvalido
        End If
L0:
        Return valComp
' Any conversion failure, such as a non-numeric year reaching CShort, ends here and is reported as
' cr1CompetInvalida.
L1:
        valComp = crEnumValCompetencia.cr1CompetInvalida
        Resume L0

    End Function

    ''' <summary>
    ''' Write-only. The value is only read back by CR_fFormatData and CR_fFormatDataEdit in their
    ''' mask-based modes.
    ''' </summary>
    Public WriteOnly Property CR_MascaraData As String
        Set(value As String)
            mvarMascara = value
        End Set
    End Property

    ''' <summary>
    ''' Left-pads pValor with the fill character, or a space when none is given, up to pNroPosicoes
    ''' characters. A value already that long or longer is returned whole and is never cut. For
    ''' example, "42" with 5 and "0" gives "00042".
    ''' </summary>
    Public Function CR_fAjustaDireita(ByVal pValor As String, ByVal pNroPosicoes As Short, Optional ByVal pFillCar As String = "") As String
        On Error Resume Next
        Dim maxNumero As String = ""
        Dim nroZeros As Short
        Dim nroPos As Short
        Dim fillCar As String = ""

        If pValor = "" Then Return ""
        If pNroPosicoes = 0 Then Return pValor

        If pFillCar = "" Then fillCar = " " Else fillCar = pFillCar

        maxNumero = pValor
        nroPos = Len6(maxNumero)
        nroZeros = pNroPosicoes - nroPos
        If nroZeros > 0 Then maxNumero = String6(nroZeros, fillCar) & maxNumero

        Return maxNumero
    End Function

    ''' <summary>
    ''' Expects day-first text. After IsDate6 accepts it, characters 4 and 5 must form a month from
    ''' 1 to 12, and the text reformatted as dd/mm/yyyy must still parse. A non-numeric month makes
    ''' CShort fail, and the handler then returns False.
    ''' </summary>
    Public Function CR_fIsDate(ByVal pData As String) As Boolean
        On Error GoTo L0

        Dim dataValida As Boolean = False

        If IsDate6(pData) Then
            Dim mesNumero As Short = CShort(Mid(pData, 4, 2))
            If mesNumero >= 1 And mesNumero <= 12 Then
                If IsDate6(Format6(pData, "dd/mm/yyyy")) Then dataValida = True
            End If
        End If
L0:
        Return dataValida
    End Function

    ''' <summary>
    ''' Accepts exactly five characters, with the hour in the first two and the minutes in the last
    ''' two. For example, "23:59" passes and "24:00" fails the hour test. Non-numeric parts fail the
    ''' conversion and fall to L0 with False.
    ''' </summary>
    Public Function CR_fIsTime(ByVal pHora As String) As Boolean
        On Error GoTo L0

        Dim hr As Short
        Dim min As Short
        Dim horaValida As Boolean = False

        If Trim(pHora) = "" Then Return horaValida
        If Len6(pHora) <> 5 Then Return horaValida
        ' Underscores are mask placeholders left in an unfilled field, so a half-typed time is
        ' rejected before conversion.
        If Left(pHora, 2) = "__" Then Return horaValida
        If Right(pHora, 2) = "__" Then Return horaValida
        hr = Left(pHora, 2)
        min = Right(pHora, 2)
        If hr > 23 Then Return horaValida
        If min > 59 Then Return horaValida
        horaValida = True
L0:
        Return horaValida
    End Function

    ''' <summary>
    ''' Numbers the week from 1 for Domingo to 7 for Sábado. Any other value gives "Inválido".
    ''' </summary>
    Public Function CR_fDiaDaSemana(ByVal pDia As Short) As String
        On Error Resume Next

        Dim nomeDia As String = ""

        Select Case pDia
            Case 1
                nomeDia = "Domingo"
            Case 2
                nomeDia = "Segunda-feira"
            Case 3
                nomeDia = "Terça-feira"
            Case 4
                nomeDia = "Quarta-feira"
            Case 5
                nomeDia = "Quinta-feira"
            Case 6
                nomeDia = "Sexta-feira"
            Case 7
                nomeDia = "Sábado"
            Case Else
                nomeDia = "Inválido"
        End Select

        Return nomeDia
    End Function

    ''' <summary>
    ''' Returns -1 for a month outside 1 to 12, and for February with year 0. February follows the
    ''' divisible-by-4 rule with the century exception: a year divisible by 400 gives 29, and one
    ''' divisible by 100 but not by 400 gives 28.
    ''' </summary>
    Public Function CR_fUltimoDiaMes(ByVal pMes As Short, ByVal pAno As Short) As Short
        On Error Resume Next
        Dim ultimoDia As Short

        If pAno = 0 And pMes = 2 Then Return -1 'retorna valor que seja DATE inválido
        If pMes < 1 Or pMes > 12 Then Return -1 'retorna valor que seja DATE inválido

        Select Case pMes
            Case 1
                ultimoDia = 31
            Case 2
                If pAno Mod 4 = 0 And (pAno Mod 100 <> 0 Or pAno Mod 400 = 0) Then
                    ultimoDia = 29
                Else
                    ultimoDia = 28
                End If
            Case 3
                ultimoDia = 31
            Case 4
                ultimoDia = 30
            Case 5
                ultimoDia = 31
            Case 6
                ultimoDia = 30
            Case 7
                ultimoDia = 31
            Case 8
                ultimoDia = 31
            Case 9
                ultimoDia = 30
            Case 10
                ultimoDia = 31
            Case 11
                ultimoDia = 30
            Case 12
                ultimoDia = 31
        End Select

        Return ultimoDia
    End Function

    ''' <summary>
    ''' Doubles each apostrophe and turns each pipe into an underscore. For example, "a'b|c" gives
    ''' "a''b_c". An empty text gives "".
    ''' </summary>
    Public Function CR_fCheckTexto(ByVal pTexto As String) As String
        On Error Resume Next
        Dim x As Short
        Dim tamanho As Short = Len6(pTexto)
        Dim texto_str As String = ""
        Dim letra As String = ""
        If tamanho > 0 Then
            For x = 1 To tamanho
                letra = Mid(pTexto, x, 1)
                If letra = "'" Then
                    texto_str = texto_str & letra & "'"
                ElseIf letra = "|" Then
                    texto_str = texto_str & "_"
                Else
                    texto_str = texto_str & letra
                End If
            Next x
        End If
        Return texto_str
    End Function

    ''' <summary>
    ''' Returns midnight on the first day of the competence month. Input that CR_fValidaCompetencia
    ''' rejects leaves through Exit Function, which returns the default DateTime value.
    ''' </summary>
    Public Function CR_fExtendCompetencia(ByVal pCompet As String) As DateTime
        On Error Resume Next
        Dim competOk As String = ""

        If CR_fValidaCompetencia(pCompet) <> crEnumValCompetencia.cr0CompetValida Then
            Exit Function
        End If

        competOk = Trim(Str6(pCompet))
        ' The text is built day-first as "01/MM/yyyy" from the last two characters and the first
        ' four characters.
        Return CDate6("01/" + Right(competOk, 2) + "/" + Left(competOk, 4))
    End Function

    ''' <summary>
    ''' Normalises a number held as text so that a comma separates the decimals and no thousands
    ''' separator remains. Null, Nothing and blank input all give "0". For example, "1,234.56" and
    ''' "1.234,56" both become "1234,56".
    ''' </summary>
    Public Function CR_fFormataValor(ByVal pValor As Object) As String
        Dim valor As String = "0"
        Dim vlrOK As String = ""
        Dim posVirgula As Short
        Dim posPonto As Short
        Dim x As Short
        Dim letra As String = ""
        Dim centavos As String = ""
        Dim sinalValor As String = ""
        Dim pValorSt As String

        If IsNull6(pValor) Then Return valor
        If IsNothing(pValor) Then Return valor

        ' Objects whose runtime type is named InternalField are read through their Value member by
        ' late binding; a null Value gives "0".
        If pValor.GetType.Name = "InternalField" Then
            If IsNull6(pValor.Value) Then Return valor
            If IsNothing(pValor) Then Return valor
            pValorSt = CStr(pValor.Value)
        Else
            pValorSt = CStr(pValor)
        End If

        If Trim(pValorSt) = "" Then Return valor

        ' A leading "0-" loses its zero, so "0-12.5" goes on as "-12.5" and ends as "-12,5".
        If Left(pValorSt, 2) = "0-" Then
            sinalValor = Mid(pValorSt, 2)
        Else
            sinalValor = pValorSt
        End If

        vlrOK = ""
        posVirgula = InStr(sinalValor, ",")
        posPonto = InStr(sinalValor, ".")

        ' Whichever separator appears later is taken as the decimal point. Everything after it
        ' becomes the cents part behind a comma, and the other separator is removed from the
        ' integer part. A separator in first position gets a leading "0", so ".5" gives "0,5".
        If posVirgula < posPonto Then
            If posPonto = 1 Then
                vlrOK = "0," & Mid(sinalValor, 2)
            Else
                centavos = "," & Mid(sinalValor, posPonto + 1)
                For x = 1 To (posPonto - 1)
                    letra = Mid(sinalValor, x, 1)
                    If letra <> "," Then vlrOK = vlrOK & letra
                Next x
                vlrOK = vlrOK & centavos
            End If
        ElseIf posVirgula > posPonto Then
            If posVirgula = 1 Then
                vlrOK = "0," & Mid(sinalValor, 2)
            Else
                centavos = "," & Mid(sinalValor, posVirgula + 1)
                For x = 1 To (posVirgula - 1)
                    letra = Mid(sinalValor, x, 1)
                    If letra <> "." Then vlrOK = vlrOK & letra
                Next x
                vlrOK = vlrOK & centavos
            End If
        Else
            ' The positions are equal only when neither separator is present (both 0), so the text
            ' is returned as it is.
            vlrOK = sinalValor
        End If

        valor = vlrOK

        Return valor

    End Function

    ''' <summary>
    ''' Scans from the right for the last comma or dot. It keeps the integer part and at most
    ''' pNroCasas characters after the separator, joins them with a comma, and converts with CDbl.
    ''' For example, "3.14159" with 2 gives 3.14 under a comma-decimal locale, the locale
    ''' CR_f77CheckRegSettings tests for.
    ''' </summary>
    Public Function CR_fTrunca(ByRef pValor As String, ByRef pNroCasas As Short) As Double
        On Error Resume Next
        Dim vlr As String = Trim(pValor)
        Dim i As Short
        Dim t As Short
        Dim retorno As Double = 0

        If vlr = "" Then Return retorno

        t = Len6(vlr)

        For i = t To 1 Step -1
            If Mid(vlr, i, 1) = "," Or Mid(vlr, i, 1) = "." Then Exit For
        Next i

        ' When the loop finds no separator it ends with i at 0, and the whole text is converted
        ' unchanged.
        If i = 0 Then
            retorno = pValor
        Else
            retorno = CDbl(Mid(vlr, 1, i - 1) & "," & Mid(vlr, i + 1, pNroCasas))
        End If

        Return retorno
    End Function

    ''' <summary>
    ''' Retorna aData no modo solicitado
    ''' </summary>
    ''' <param name="pData">String com data</param>
    ''' <param name="pModo">0-mm/dd/yyyy</param>
    ''' <returns>String com data na formatação solicitada</returns>
    ''' <remarks></remarks>
    Public Function CR_FormatData(pData As String, pModo As Short) As String
        ' Thin wrapper; all logic is in CR_fFormatData.
        Return CR_fFormatData(pData, pModo)
    End Function

    Public Function CR_fFormatData(ByVal pData As String, ByVal pModo As Short) As String
        'obsoleto

        Dim newData As String = ""
        Dim string_Mascara As String

        ' A non-date raises error 22 instead of returning, so callers get an exception rather than
        ' an empty string.
        If Not IsDate6(pData) Then
            newData = ""
            Err.Raise(22, "Lib:FormatData", "", "HUMANUS")
        Else
            If Trim(mvarMascara) <> "" Then
                string_Mascara = mvarMascara
            Else
                string_Mascara = "mm/dd/yyyy"
            End If

            ' Mode 0 wraps mm/dd/yyyy in # marks. Modes 1 and 3 quote dd/mm/yyyy, and mode 4
            ' quotes yyyy/mm/dd. Mode 2 and any unknown mode quote the date formatted with the
            ' stored mask, or with mm/dd/yyyy when no mask is set.
            Select Case pModo

                Case 0
                    newData = "#" & Format6(pData, "mm/dd/yyyy") & "#"
                    Return newData
                Case 1
                    newData = "'" & Format6(pData, "dd/mm/yyyy") & "'"
                    Return newData
                Case 2
                    newData = "'" & Format6(pData, string_Mascara) & "'"
                    Return newData
                Case 3
                    newData = "'" & Format6(pData, "dd/mm/yyyy") & "'"
                    Return newData
                Case 4
                    newData = "'" & Format6(pData, "yyyy/mm/dd") & "'"
                    Return newData
                Case Else
                    newData = "'" & Format6(pData, string_Mascara) & "'"
            End Select
        End If
        Return newData
    End Function

    Public Function CR_FormatDataEdit(ByVal pData As String, ByVal pModo As Short, Optional pMask As String = "") As String
        ' Thin wrapper; all logic is in CR_fFormatDataEdit.
        Return CR_fFormatDataEdit(pData, pModo, pMask)
    End Function

    ''' <summary>
    ''' Retorna aData no modo solicitado
    ''' </summary>
    ''' <param name="pData">String com data</param>
    ''' <param name="pModo">0-mm/dd/yyyy</param>
    ''' <param name="pMask">mascara</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CR_fFormatDataEdit(ByVal pData As String, ByVal pModo As Short, Optional ByVal pMask As String = "") As String
        ' Unlike CR_fFormatData, a non-date returns the bare word NULL with no quotes, while every
        ' other path returns a value wrapped in single quotes. The result is set by assigning to
        ' the function name.
        On Error Resume Next
        Dim string_Mascara As String = ""

        If Not IsDate6(pData) Then
            Return "NULL"
        End If

        ' pMask, or dd/mm/yyyy when it is blank, is used by mode 0 and unknown modes. Mode 2 uses
        ' the stored class mask instead.
        If IsMissing6(pMask) Or Trim(pMask) = "" Then
            string_Mascara = "dd/mm/yyyy"
        Else
            string_Mascara = pMask
        End If

        Select Case pModo
            Case 0
                CR_fFormatDataEdit = "'" & Format6(pData, string_Mascara) & "'"
            Case 1
                CR_fFormatDataEdit = "'" & Format6(pData, "dd/mm/yyyy") & "'"
            Case 2
                If Trim(mvarMascara) <> "" Then
                    string_Mascara = mvarMascara
                Else
                    string_Mascara = "mm/dd/yyyy"
                End If
                CR_fFormatDataEdit = "'" & Format6(pData, string_Mascara) & "'"
            Case 3
                CR_fFormatDataEdit = "'" & Format6(pData, "dd/mm/yyyy") & "'"
            Case 4
                CR_fFormatDataEdit = "'" & Format6(pData, "yyyy/mm/dd") & "'"
            Case Else
                CR_fFormatDataEdit = "'" & Format6(pData, string_Mascara) & "'"
        End Select

    End Function

    Public Function CR_DesformatVlr(ByVal pValor As String) As String
        ' Passes the string on to the Object overload, which does the parsing.
        Return CR_fDesformatVlr(pValor)
    End Function

    ''' <summary>
    ''' Converts comma-decimal text with dot thousands separators into dot-decimal text. For
    ''' example, "1.234,56" finds the comma at 6, takes ".56" as the fraction, and keeps "1234" from
    ''' the first 5 characters, giving "1234.56". Without a comma, every dot is dropped, so "1.234"
    ''' gives "1234". Null, Nothing, blank input and any runtime error give "0".
    ''' </summary>
    Public Function CR_fDesformatVlr(ByVal pValor As Object) As String
        On Error GoTo L1
        Dim valFinal As String
        Dim vlrFracao As String = ""
        Dim x As Short
        Dim y As Short
        Dim letra As String = ""
        Dim pValorSt As String

        If IsDBNull(pValor) Then
            valFinal = "0"
            vlrFracao = ""
        Else
            If IsNothing(pValor) Then
                valFinal = "0"
                vlrFracao = ""
            Else
                If pValor.GetType.Name = "InternalField" Then
                    If IsDBNull(pValor.Value) Then Return "0"
                    If IsNothing(pValor) Then Exit Function
                    pValorSt = CStr(pValor.Value)
                Else
                    pValorSt = CStr(pValor)
                End If
                If Trim(pValorSt) = "" Then
                    valFinal = "0"
                    vlrFracao = ""
                Else
                    x = InStr(pValorSt, ",")
                    If x = 0 Then
                        'nao existe fração
                        x = Len6(pValorSt)
                    Else
                        vlrFracao = "." + Right(pValorSt, Len6(pValorSt) - x)
                        ' y is the length of the comma plus the fraction, so x becomes the length
                        ' of the integer part before the comma.
                        y = Len6(pValorSt) - x + 1
                        x = Len6(pValorSt) - y
                    End If
                    valFinal = ""
                    For y = 1 To x
                        letra = Mid(pValorSt, y, 1)
                        If letra <> "." Then
                            valFinal = valFinal & letra
                        End If
                    Next y
                End If
            End If
        End If
L0:

        Return valFinal & vlrFracao

L1:
        valFinal = "0"
        vlrFracao = ""
        Resume L0
    End Function

    ''' <summary>
    ''' Pads the name with "z" to 70 characters; longer names use only their first 70. It then sums
    ''' (Asc(c) - 33) times the position for each character. The sum is multiplied by a base chosen
    ''' by pClsBD, plus the workstation count and the version key, and half of pLUPrincipal
    ''' (truncated) is added. An empty name or blank version gives "".
    ''' </summary>
    Public Function CR_f76CalculaLicenca(ByVal pEmpRz As String, ByVal pClsBD As Short, ByVal pNroWS As Short, ByVal pVersao As String, Optional ByVal pLUPrincipal As Integer = 0) As String
        'obsoleto
        Dim empNomeChave As String = ""
        Dim empNomeIni As String = ""
        Dim empNome_valor As Short
        Dim namesum As Integer
        Dim numVal As Short
        Dim namelen As Short
        Dim licenca As String = ""

        If pEmpRz <> "" Then
            If Trim(pVersao) <> "" Then
                empNomeIni = pEmpRz
                empNome_valor = Len6(empNomeIni)
                If empNome_valor < 70 Then
                    empNomeChave = empNomeIni + String6(70 - empNome_valor, "z")
                Else
                    empNomeChave = empNomeIni
                End If

                If pClsBD = 0 Then                'ACCESS
                    namelen = 42
                ElseIf pClsBD = 1 Then            'SQLSERVER
                    namelen = 52
                ElseIf pClsBD = 2 Then            'SQLSERVER + SBD
                    namelen = 62
                Else                              'ORACLE
                    namelen = 72
                End If

                ' Adds the first and third characters of the version as digits; for example, "7.7"
                ' gives 14.
                Dim versaoChave As Short = CShort(Left(pVersao, 1)) + CShort(Mid(pVersao, 3, 1))

                namesum = 0
                For numVal = 1 To 70
                    namesum = namesum + (Asc(Mid(empNomeChave, numVal, 1)) - 33) * numVal
                Next numVal

                licenca = CStr(CInt(namesum * (namelen + pNroWS + versaoChave) + Fix(pLUPrincipal / 2)))
            End If
        End If

        Return licenca

    End Function

    ''' <summary>
    ''' Modes: 1 drops the fraction and adds 1 when one existed, so 2.3 gives 3 (and -2.3 gives -1).
    ''' Mode 2 truncates. Mode 3 rounds through the "fixed" format. Mode 5 truncates to pFator
    ''' decimals. Unknown modes give 0. A zero value returns 0, and any error returns pValor
    ''' unchanged.
    ''' </summary>
    Public Function CR_fArredondaCalculo(ByVal pFator As Short, ByVal pValor As Double, ByVal pModo As Short) As Double
        'obsoleto
        On Error GoTo L2
        Dim vlrArredondado As Double = 0

        If pValor = 0 Then Return vlrArredondado

        Select Case pModo
            Case 1
                vlrArredondado = Fix(pValor)
                Dim fracao As Double = pValor - vlrArredondado
                If fracao = 0 Then
                    Return vlrArredondado
                Else
                    vlrArredondado += 1
                End If
            Case 2
                vlrArredondado = Fix(pValor)
            Case 3
                vlrArredondado = Format6(pValor, "fixed")
            Case 4
                ' Mode 4 gives the amount needed to reach the next multiple of pFator. For
                ' example, pFator 5 and 12.34 give a largest multiple of 10 and a remainder of
                ' 2.34, so the result is 2.66. An exact multiple gives 0.
                vlrArredondado = CR_fTrunca(pValor, 2)
                Dim numInteiro As Double = Fix(vlrArredondado / pFator) * pFator

                If vlrArredondado = numInteiro Then
                    vlrArredondado = 0
                Else
                    vlrArredondado = pFator - CR_fTrunca(Format6(vlrArredondado - numInteiro, "fixed"), 2)
                End If
            Case 5
                vlrArredondado = CR_fTrunca(pValor, pFator)
            Case Else
        End Select
L1:
        Return vlrArredondado
L2:
        vlrArredondado = pValor
        Resume L1
    End Function

    ''' <summary>
    ''' Treats the fraction as minutes and divides it by 0.6 through the chain of multiplications
    ''' and divisions. For example, 2.45 gives 0.45 / 0.6 = 0.75 and returns 2.75. A fraction above
    ''' 0.59 is not a valid minute count, so the input is returned unchanged.
    ''' </summary>
    Public Function CR_fConvMinParaCents(ByVal pRefMin As Double) As Double
        'obsoleto
        Dim minInt As Short
        Dim minFracao As Double

        minInt = CShort(Fix(pRefMin))
        minFracao = Format6(pRefMin - minInt, "#,##0.000000")
        If minFracao > 0.59 Then
            Return pRefMin
        Else
            minFracao = minFracao * 10000
            minFracao = minFracao / 6#
            minFracao = minFracao * 10
            minFracao = minFracao / 100
            minFracao = Format6(minFracao / 100, "#,##0.0000")
        End If

        Return Format6(minInt + minFracao, "#,##0.0000")
    End Function

    ''' <summary>
    ''' Computes the two check digits with weights 10 down to 2 on the first nine digits, then
    ''' weights 11 down to 2 on the first ten. Each remainder mod 11 of 0 or 1 gives a digit of 0;
    ''' any other remainder r gives 11 - r. Characters after the eleventh are ignored, and a
    ''' non-digit among the first eleven throws from CShort.
    ''' </summary>
    Public Function CR_fCalcDgCPF(ByVal pCPF As String) As Boolean
        Dim CPFvalido As Boolean = False
        Dim peso As Short
        Dim pos As Short
        Dim nd As Short
        Dim nr As Short
        Dim nv As Short
        Dim dg_calculado As Short
        Dim dg1 As Short
        Dim dg2 As Short

        If Len6(pCPF) < 11 Then Return CPFvalido
        peso = 10
        nv = 0
        For pos = 1 To 9
            nd = CShort(Mid(pCPF, pos, 1)) * peso
            nv = nv + nd
            peso = peso - 1
        Next pos
        ' The remainder is found as nv minus 11 times the truncated quotient. For example, nv of
        ' 100 gives 9 × 11 = 99 and a remainder of 1, so the digit is 0.
        dg_calculado = CShort(CR_fTrunca(CStr(nv / 11), 0)) * 11
        nr = nv - dg_calculado

        If Not nr = 0 And Not nr = 1 Then
            dg1 = 11 - nr
        Else
            dg1 = 0
        End If

        peso = 11
        nv = 0
        For pos = 1 To 10
            nd = CShort(Mid(pCPF, pos, 1)) * peso
            nv = nv + nd
            peso = peso - 1
        Next pos
        dg_calculado = CShort(CR_fTrunca(CStr(nv / 11), 0)) * 11
        nr = nv - dg_calculado
        If Not nr = 0 And Not nr = 1 Then
            dg2 = 11 - nr
        Else
            dg2 = 0
        End If

        If CShort(Mid(pCPF, 10, 1)) = dg1 And CShort(Mid(pCPF, 11, 1)) = dg2 Then
            CPFvalido = True
        End If

        Return CPFvalido
    End Function

    ''' <summary>
    ''' Parses the digits as an unsigned number and reformats them. Zero padding restores leading
    ''' zeros, so "1" gives "000.000.000-01". The backslashes make the dots literal rather than a
    ''' decimal point. Non-digit text throws, and null or whitespace is returned as given.
    ''' </summary>
    Public Function CR_FormataCPF(ByVal cpf As String) As String
        If String.IsNullOrWhiteSpace(cpf) Then Return cpf
        Return Convert.ToUInt64(cpf).ToString("000\.000\.000\-00")
    End Function

    ''' <summary>
    ''' Same approach as CR_FormataCPF, so "123" gives "00000-123".
    ''' </summary>
    Public Function CR_FormataCEP(ByVal cep As String) As String
        If String.IsNullOrWhiteSpace(cep) Then Return cep
        Return Convert.ToUInt64(cep).ToString("00000-000")
    End Function

    ''' <summary>
    ''' Weights the first ten digits from right to left with 2, 3 up to 9, then starts again at 2.
    ''' The check digit is 0 when the remainder mod 11 is 0 or 1, and otherwise 11 minus the
    ''' remainder. The result is True when the eleventh character equals that digit.
    ''' </summary>
    Public Function CR_fCalcDgPIS(ByVal pPIS As String) As Boolean
        If Len6(pPIS) < 11 Then Return False
        Dim peso As Short = 2
        Dim produto As Short
        Dim soma As Short = 0
        Dim resdiv As Short
        Dim dg_calculado As Short
        Dim nr As Short = CShort(Mid(pPIS, 10, 1))
        Dim pis_dg As Short
        Dim pos As Short
        Dim PISvalido As Boolean = False

        For pos = 10 To 1 Step -1
            produto = CShort(Mid(pPIS, pos, 1)) * peso
            soma = soma + produto
            peso = peso + 1
            If peso > 9 Then peso = 2
        Next pos
        dg_calculado = CShort(CR_fTrunca(CStr(soma / 11), 0)) * 11
        resdiv = soma - dg_calculado

        If Not resdiv = 0 And Not resdiv = 1 Then
            pis_dg = 11 - resdiv
        Else
            pis_dg = 0
        End If

        If CShort(Mid(pPIS, 10, 1)) = nr And CShort(Mid(pPIS, 11, 1)) = pis_dg Then
            PISvalido = True
        End If

        Return PISvalido
    End Function

    ''' <summary>
    ''' The text is trimmed before mapping, but a text that is empty after trimming is returned
    ''' untrimmed. When pMaiusculas is set, each letter is upper-cased before the lookup, so
    ''' accented lower-case letters come out as plain capitals. Characters not in the table pass
    ''' unchanged.
    ''' </summary>
    Public Function CR_fEliminaAcentos(ByVal pTexto As String, ByVal pMaiusculas As Boolean) As String
        On Error Resume Next
        Dim pos As Short
        Dim tamanho As Short
        Dim param As String = Trim(pTexto)
        Dim newTextoOK As String = ""
        Dim newLetra As String = ""
        Dim letra As String = ""

        tamanho = Len6(param)

        If tamanho = 0 Then Return pTexto

        For pos = 1 To tamanho
            If pMaiusculas Then
                letra = UCase(Mid(param, pos, 1))
            Else
                letra = Mid(param, pos, 1)
            End If
            Select Case letra
                Case "á", "à", "ä", "ã", "â"
                    newLetra = "a"
                Case "Á", "À", "Ä", "Ã", "Â"
                    newLetra = "A"
                Case "ç"
                    newLetra = "c"
                Case "Ç"
                    newLetra = "C"
                Case "é", "ë", "è", "ê"
                    newLetra = "e"
                Case "É", "Ë", "È", "Ê"
                    newLetra = "E"
                Case "í", "ï", "ì"
                    newLetra = "i"
                Case "Í", "Ï", "Ì"
                    newLetra = "I"
                Case "ó", "ö", "ò", "ô", "õ"
                    newLetra = "o"
                Case "Ó", "Ö", "Ò", "Ô", "Õ"
                    newLetra = "O"
                Case "ñ"
                    newLetra = "n"
                Case "Ñ"
                    newLetra = "N"
                Case "ú", "ü", "ù", "û"
                    newLetra = "u"
                Case "Ú", "Ü", "Ù", "Û"
                    newLetra = "U"
                Case Else
                    newLetra = letra
            End Select
            newTextoOK = newTextoOK + newLetra
            ' Yields to the message loop once per character, so long texts do not freeze the
            ' interface.
            DoEvents6()
        Next pos
        Return newTextoOK
    End Function

    ''' <summary>
    ''' True only for a single ASCII digit character; longer strings and other characters give
    ''' False.
    ''' </summary>
    Public Function CR_fIsDigito(ByVal pCar As String) As Boolean
        'obsoleto
        Dim isDigito As Boolean

        Select Case pCar
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                isDigito = True
            Case Else
                isDigito = False
        End Select

        Return isDigito
    End Function

    ''' <summary>
    ''' Looks only at the first character, upper-cased, and tests whether it falls in the range "A"
    ''' to "Z".
    ''' </summary>
    Public Function CR_fIsLetra(ByRef pLetra As String) As Boolean
        'obsoleto
        Dim newLetra As String = ""

        If Trim(pLetra) = "" Then Return False

        newLetra = UCase(Left(pLetra, 1))

        If newLetra >= "A" And newLetra <= "Z" Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Doubles every occurrence of pCarac; for example, "a%b" with "%" gives "a%%b". Each character
    ''' is compared alone, so a pCarac longer than one character never matches. A text that is blank
    ''' after trimming gives "", and a blank pCarac returns the text untouched.
    ''' </summary>
    Public Function CR_fEscCaracter(ByVal pTexto As String, ByVal pCarac As String) As String
        Dim x As Short
        Dim texto_str As String = ""
        Dim letra As String = ""

        If Trim(pTexto) = "" Then Return ""
        If Trim(pCarac) = "" Then Return pTexto

        texto_str = ""
        For x = 1 To Len6(pTexto)
            letra = Mid(pTexto, x, 1)
            texto_str = texto_str + letra
            If letra = pCarac Then texto_str = texto_str + pCarac
        Next x
        Return texto_str
    End Function

    ''' <summary>
    ''' Spells a value out in Portuguese words with the given currency names, and adds the cents
    ''' through a recursive call. Zero gives "", and any error also gives "".
    ''' </summary>
    Public Function CR_fExtenso(ByVal Valor As Double, ByVal MoedaPlural As String, ByVal MoedaSingular As String) As String
        On Error GoTo L1
        Dim valorFmt As String = ""
        Dim Negativo As Boolean = Valor < 0
        Dim r As String = ""
        Dim i As Short
        Dim n As Short
        Dim unid() As String = Nothing
        Dim dez() As String = Nothing
        Dim cent() As String = Nothing
        Dim qtdSingular() As String = Nothing
        Dim qtdPlural() As String = Nothing
        Dim extenso As String = ""
        Valor = Abs6(Valor)
        If Valor = 0 Then Return extenso
        unid = New String() {Nothing, "Um", "Dois", "Três", "Quatro", "Cinco", "Seis", "Sete", "Oito", "Nove", "Dez", "Onze", "Doze", "Treze", "Quatorze", "Quinze", "Dezesseis", "Dezessete", "Dezoito", "Dezenove"}
        dez = New String() {Nothing, Nothing, "Vinte", "Trinta", "Quarenta", "Cinqüenta", "Sessenta", "Setenta", "Oitenta", "Noventa"}
        cent = New String() {Nothing, "Cento", "Duzentos", "Trezentos", "Quatrocentos", "Quinhentos", "Seiscentos", "Setecentos", "Oitocentos", "Novecentos"}
        qtdSingular = New String() {Nothing, " Mil", " Milhão", " Bilhão", " Trilhão", " Quatrilhão"}
        qtdPlural = New String() {Nothing, " Mil", " Milhões", " Bilhões", " Trilhões", " Quatrilhões"}
        ' Keeps the integer part as 18 zero-padded digits; for example, 1234.5 gives fifteen zeros
        ' followed by "1234". The loop then reads six groups of three digits, and (18 - i) \ 3
        ' picks the scale word, from 5 for the first group down to 0 for the last.
        valorFmt = Left(Format6(Valor, String6(18, "0") & ".000"), 18)
        i = 1
        Do
            n = CShort(Val(Mid(valorFmt, i, 3)))
            If n <> 0 Then
                If n = 1 Then
                    r = "Um" + qtdSingular((18 - i) \ 3)
                Else
                    If n = 100 Then
                        r = "Cem" + qtdPlural((18 - i) \ 3)
                    Else
                        r = cent(n \ 100)
                        n = n Mod 100
                        ' In VB string comparison Nothing equals "", so tests of the form r <>
                        ' Nothing here mean "r is not empty".
                        If n <> 0 And r <> Nothing Then
                            r += " e "
                        End If
                        If n < 20 Then
                            r += unid(n)
                        Else
                            r += dez(n \ 10)
                            n = n Mod 10
                            If n <> 0 And r <> Nothing Then
                                r += " e "
                            End If
                            r += unid(n)
                        End If
                        r += qtdPlural((18 - i) \ 3)
                    End If
                End If
                If r <> Nothing Then
                    If extenso <> Nothing Then
                        n = CShort(Val(Mid(valorFmt, i, 3)))
                        ' Only before the last group: it is joined with " e " when it is below 100
                        ' or a whole hundred, and with ", " otherwise. For example, 1234 becomes
                        ' "Um Mil, Duzentos e Trinta e Quatro".
                        If i = 16 And (n < 100 Or n Mod 100 = 0) Then
                            extenso += " e "
                        Else
                            extenso += ", "
                        End If
                    End If
                    extenso += r
                End If
            End If
            i += 3
        Loop Until i > 18
        If extenso <> Nothing Then
            If Negativo Then extenso = "Menos " + extenso
            ' The singular currency name is used only when the integer part is exactly 1.
            If Int(Valor) = 1 Then
                extenso = extenso + " " + MoedaSingular
            Else
                extenso = extenso + " " + MoedaPlural
            End If
        End If
        ' Adding 0.1 before Int keeps binary rounding from losing a cent. For example, 0.5 gives
        ' 50, which spells "Cinqüenta Centavos".
        n = CShort(Int((Valor - Int(Valor)) * 100.0 + 0.1))
        If n <> 0 Then
            r = CR_fExtenso(n, "Centavos", "Centavo")
            If extenso <> Nothing Then extenso += " e "
            extenso += r
        End If
L0:
        Return extenso

L1:
        extenso = ""
        Resume L0

    End Function

    ''' <summary>
    ''' Does not return False on failure; each failed check raises its own error. Today's date must
    ''' print in at least 10 characters or error 1010 is raised. The value 0.5 must print as "0,50"
    ''' (comma decimals) or error 1011 is raised. The comma-decimal conversions in CR_fTrunca and
    ''' CR_fConvMinParaCents depend on the second check.
    ''' </summary>
    Public Function CR_f77CheckRegSettings() As Boolean
        'certifica se as definições regionais são compatíveis
        Dim hoje As DateTime = Today

        If Len6(CStr(hoje)) < 10 Then 'codeNumber: 1010
            Err.Raise(1010, "Lib:CheckRegSettings", "", "HUMANUS")
            Exit Function
        End If

        If Format6(0.5, "#,##0.00") <> "0,50" Then '1011
            Err.Raise(1011, "Lib:CheckRegSettings", "", "HUMANUS")
            Exit Function
        End If

        Return True

    End Function

    ''' <summary>
    ''' Values below 16 always give two characters, so 10 gives "0A". Larger values are built from
    ''' the right by taking mod 16 repeatedly, then padded to an even length. For example, 300 gives
    ''' "12C" and then "012C".
    ''' </summary>
    Public Function CR_fCDecimal2Hexa(ByVal Dec As Integer) As String
        'obsoleto
        Dim Digito As Short
        Dim Dividendo As Integer = 0
        Dim Hex As String = ""


        If Dec < 16 Then
            Hex = "0" + CR_fCDigDecHex(CShort(Dec))
            Return Hex
        End If

        Hex = ""

        Dividendo = Dec
        While Dividendo > 15
            Digito = Dividendo Mod 16
            Hex = CR_fCDigDecHex(Digito) & Hex
            Dividendo = CInt(Fix(Dividendo / 16))
        End While

        Hex = CR_fCDigDecHex(CShort(Dividendo)) + Hex
        If Len6(Hex) Mod 2 <> 0 Then Hex = "0" & Hex

        Return Hex
    End Function

    ''' <summary>
    ''' mult(n) holds 16 to the power n - 1, and the reversed copy puts the least significant digit
    ''' first. For example, "1F" reverses to "F1": 15 × 1 + 1 × 16 = 31. A digit outside 0 to F adds
    ''' -1 times its weight. Texts longer than eight characters overflow Integer while the weights
    ''' are built.
    ''' </summary>
    Public Function CR_fCHex2Decimal(ByVal Hex As String) As Integer
        'obsoleto
        Dim tamHex As Short
        Dim nDigito As Integer
        Dim nPos As Short = 0
        Dim peso As Integer
        Dim HexInv As String = ""
        Dim digHex As String = ""
        Dim antMult As Integer

        If Trim(Hex) = "" Then Return 0

        tamHex = Len6(Hex)
        Dim mult(tamHex) As Integer
        mult(nPos) = 0
        mult(1) = 1
        antMult = 1

        For nPos = 2 To tamHex
            mult(nPos) = antMult * 16
            antMult = antMult * 16
        Next nPos

        For nPos = 1 To tamHex
            HexInv = Mid(Hex, nPos, 1) & HexInv
        Next

        For nPos = 1 To tamHex
            digHex = Mid(HexInv, nPos, 1)
            nDigito = CR_fDigHexDec(digHex)
            peso = nDigito * mult(nPos)
            CR_fCHex2Decimal += peso
        Next nPos
        Return CR_fCHex2Decimal
    End Function

    ''' <summary>
    ''' Maps 0 to 15 to a single hex character; any other value gives "*".
    ''' </summary>
    Public Function CR_fCDigDecHex(ByVal Digito As Short) As String
        'obsoleto
        Select Case Digito
            Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
                Return CType(Digito, String)
            Case 10
                Return "A"
            Case 11
                Return "B"
            Case 12
                Return "C"
            Case 13
                Return "D"
            Case 14
                Return "E"
            Case 15
                Return "F"
        End Select
        Return "*"
    End Function

    ''' <summary>
    ''' Accepts one character, with letters in either case. Anything else, including longer strings,
    ''' gives -1.
    ''' </summary>
    Public Function CR_fDigHexDec(ByVal Hex As String) As Short
        'obsoleto
        'Valida o conteudo de uma string como hex
        Dim hexa As String = UCase(Hex)
        Select Case hexa
            Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                Return CType(Hex, Short)
            Case "A"
                Return 10
            Case "B"
                Return 11
            Case "C"
                Return 12
            Case "D"
                Return 13
            Case "E"
                Return 14
            Case "F"
                Return 15
        End Select
        Return -1
    End Function

    ''' <summary>
    ''' When the text ends with "*@" followed by nine characters, the name is the part before the
    ''' first "*@". Those nine characters are appended after the name is padded to 70 with "z", and
    ''' the sum runs over 79 positions. Otherwise it runs over 70 positions. The key is valid when
    ''' the weighted sum times pVersao equals pChave. A blank name, a zero version or a zero key
    ''' gives False.
    ''' </summary>
    Public Function CR_f77ValidaChaveAtivacao(ByVal pRzSocial As String, ByVal pVersao As Short, ByVal pChave As Integer) As Boolean
        'obsoleto
        Dim NameDist As String = ""
        Dim NamePart As String = ""
        Dim DistName As String = ""
        Dim x As Short
        Dim NameSum As Integer
        Dim licencaOK As Boolean = False

        If Trim(pRzSocial) = "" Then Return licencaOK
        If pVersao = 0 Then Return licencaOK
        If pChave = 0 Then Return licencaOK

        Dim compPart As Boolean
        If Mid(Right(pRzSocial, 11), 1, 2) = "*@" Then 'caso realmente a string possua uma chave de componente no final
            compPart = True
            NamePart = Mid(pRzSocial, 1, InStr(pRzSocial, "*@") - 1)
            DistName = Right(pRzSocial, 9)
        Else
            compPart = False
            NamePart = pRzSocial
            DistName = ""
        End If

        NameSum = 0

        NameDist = Trim(NamePart)
        If Len6(NameDist) < 70 Then
            NameDist = NameDist & String6(70 - Len6(NameDist), "z")
        End If

        If compPart Then
            NameDist = NameDist & DistName
            For x = 1 To 79
                NameSum = NameSum + (Asc(Mid$(NameDist, x, 1)) - 33) * x
            Next x
        Else
            For x = 1 To 70
                NameSum = NameSum + (Asc(Mid$(NameDist, x, 1)) - 33) * x
            Next x
        End If
        If NameSum * pVersao = pChave Then licencaOK = True

        Return licencaOK
    End Function

    ''' <summary>
    ''' From each string it takes the characters at odd positions 3, 5 and so on. The count of
    ''' characters taken is 71 minus the character code of the first character; for example, a
    ''' leading "A" (65) takes 6 characters, ending at position 13. The two extracted strings are
    ''' then compared for equality.
    ''' </summary>
    Public Function CR_f77ComparaSenhas(ByVal pSenha1 As String, ByVal pSenha2 As String) As Boolean
        'obsoleto
        Dim Pwd11 As String
        Dim Pwd1 As String
        Dim Pwd22 As String
        Dim Pwd2 As String
        Dim x As Short
        Dim senhasIguais As Boolean = False

        Pwd11 = Left(pSenha1, 1)
        Pwd1 = ""
        For x = 3 To ((71 - Asc(Pwd11)) * 2) + 1 Step 2
            Pwd1 = Pwd1 + Mid$(pSenha1, x, 1)
        Next
        DoEvents6()

        Pwd22 = Left(pSenha2, 1)
        Pwd2 = ""
        For x = 3 To ((71 - Asc(Pwd22)) * 2) + 1 Step 2
            Pwd2 = Pwd2 + Mid$(pSenha2, x, 1)
        Next
        DoEvents6()
        If Pwd1 = Pwd2 Then senhasIguais = True

        Return senhasIguais
    End Function

    ''' <summary>
    ''' A masked field returns ClipText, which leaves out the mask's literal characters. An unmasked
    ''' field returns its plain Text.
    ''' </summary>
    Public Shared Function GetTextBoxValue(ByVal field As VB6MaskEdBox) As Object
        If String.IsNullOrEmpty(field.Mask) Then Return field.Text
        Return field.ClipText
    End Function

    ''' <summary>
    ''' A DBNull value is mapped by column type: "" for adVarChar, 0 for adInteger, adSmallInt and
    ''' adNumeric, and Nothing for every other type. A Nothing field yields Nothing through the
    ''' null-conditional access, and a non-null value is returned as it is.
    ''' </summary>
    Public Shared Function GetDBValue(ByVal field As Field) As Object
        Dim valor As Object = field?.Value

        If IsDBNull(valor) Then
            Select Case field?.Type
                Case DataTypeEnum.adVarChar
                    Return ""
                Case DataTypeEnum.adInteger, DataTypeEnum.adSmallInt, DataTypeEnum.adNumeric
                    Return 0
                Case Else
                    Return Nothing
            End Select
        Else
            Return valor
        End If
    End Function

End Class
