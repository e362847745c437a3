Imports System.Globalization
Imports System.Threading
Imports ADODB
Imports DaldeLor
Imports VBLibrary
Imports Xunit

''' <summary>
''' Checks CRBiblioteca through its public members, one behaviour per Fact, with the expected values
''' written for a Brazilian culture.
''' </summary>
Public Class CRBibliotecaTests
    ''' <summary>
    ''' xUnit builds a new class instance for every Fact, so a CR_MascaraData set in one test never
    ''' reaches another.
    ''' </summary>
    Private ReadOnly biblioteca As New CRBiblioteca()

    Public Sub New()
        ' Expected strings assume comma decimals and day-first dates, so each test starts under
        ' pt-BR even if an earlier test on this thread switched culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-BR")
    End Sub

    ''' <summary>
    ''' Returns the Visual Basic error number raised by the action, or 0 when it runs without
    ''' throwing, so tests can assert codes such as 22 and 1011.
    ''' </summary>
    Private Shared Function ErrNumber(ByVal action As Action) As Integer
        Try
            action()
        Catch ex As Exception
            ' A Visual Basic Catch block fills the Err object from the caught exception, which is
            ' why Err.Number holds the code here.
            Return Err.Number
        End Try
        Return 0
    End Function

    <Fact>
    Public Sub CreatedByProgId()
        ' Late binding through the ProgId, as host programs do, so the member call below is
        ' resolved at run time.
        Dim criada As Object = CreateObject("LormeRel77.CRBiblioteca")
        Assert.IsType(Of CRBiblioteca)(criada)
        Assert.Equal("Março", criada.CR_fNomeDoMes(3, False))
    End Sub

    <Fact>
    Public Sub NomeDoMes()
        ' The second argument selects the three-letter abbreviation; a month outside 1 to 12 gives
        ' "Inválido" in either form.
        Assert.Equal("Dezembro", biblioteca.CR_fNomeDoMes(12, False))
        Assert.Equal("Dez", biblioteca.CR_fNomeDoMes(12, True))
        Assert.Equal("Inválido", biblioteca.CR_fNomeDoMes(13, True))
    End Sub

    <Fact>
    Public Sub DiaDaSemana()
        Assert.Equal("Sábado", biblioteca.CR_fDiaDaSemana(7))
        Assert.Equal("Inválido", biblioteca.CR_fDiaDaSemana(8))
    End Sub

    <Fact>
    Public Sub UltimoDiaMes()
        ' Results are Short: 2020 is a leap year, so February gives 29, while month 13 or year 0
        ' gives -1.
        Assert.Equal(30S, biblioteca.CR_fUltimoDiaMes(4, 2021))
        Assert.Equal(31S, biblioteca.CR_fUltimoDiaMes(1, 2021))
        Assert.Equal(29S, biblioteca.CR_fUltimoDiaMes(2, 2020))
        Assert.Equal(28S, biblioteca.CR_fUltimoDiaMes(2, 2021))
        Assert.Equal(-1S, biblioteca.CR_fUltimoDiaMes(13, 2021))
        Assert.Equal(-1S, biblioteca.CR_fUltimoDiaMes(2, 0))
    End Sub

    <Fact>
    Public Sub IsDate()
        ' Read day first under pt-BR, so 31/02 and a month of 13 both fail.
        Assert.True(biblioteca.CR_fIsDate("31/12/2020"))
        Assert.False(biblioteca.CR_fIsDate("31/02/2020"))
        Assert.False(biblioteca.CR_fIsDate("01/13/2020"))
    End Sub

    <Fact>
    Public Sub IsTime()
        ' Only two-digit HH:MM passes: a one-digit hour, mask placeholders, hour 24 and minute 60
        ' all fail.
        Assert.True(biblioteca.CR_fIsTime("23:59"))
        Assert.False(biblioteca.CR_fIsTime(""))
        Assert.False(biblioteca.CR_fIsTime("9:30"))
        Assert.False(biblioteca.CR_fIsTime("__:30"))
        Assert.False(biblioteca.CR_fIsTime("24:00"))
        Assert.False(biblioteca.CR_fIsTime("12:60"))
    End Sub

    <Fact>
    Public Sub FormatData()
        ' Style 0 gives a #month/day/year# literal, 1 and 3 a quoted day-first date, 4 year first,
        ' and 2 follows CR_MascaraData, month first until that mask is set.
        Assert.Equal("#12/31/2020#", biblioteca.CR_FormatData("31/12/2020", 0))
        Assert.Equal("'31/12/2020'", biblioteca.CR_fFormatData("31/12/2020", 1))
        Assert.Equal("'31/12/2020'", biblioteca.CR_fFormatData("31/12/2020", 3))
        Assert.Equal("'12/31/2020'", biblioteca.CR_fFormatData("31/12/2020", 2))
        Assert.Equal("'2020/12/31'", biblioteca.CR_fFormatData("31/12/2020", 4))
        ' The mask uses VB6 letters, where "mm" after a day or year means the month.
        biblioteca.CR_MascaraData = "yyyy-mm-dd"
        Assert.Equal("'2020-12-31'", biblioteca.CR_fFormatData("31/12/2020", 2))
        ' Text that is no date raises error 22 here rather than returning a value.
        Assert.Equal(22, ErrNumber(Sub() biblioteca.CR_fFormatData("sem data", 1)))
    End Sub

    <Fact>
    Public Sub FormatDataEdit()
        ' A third argument overrides the mask for this call alone, and style 2 reads
        ' CR_MascaraData as before.
        Assert.Equal("'31/12/2020'", biblioteca.CR_FormatDataEdit("31/12/2020", 0))
        Assert.Equal("'2020-12-31'", biblioteca.CR_fFormatDataEdit("31/12/2020", 0, "yyyy-mm-dd"))
        biblioteca.CR_MascaraData = "dd-mm-yyyy"
        Assert.Equal("'31-12-2020'", biblioteca.CR_fFormatDataEdit("31/12/2020", 2))
        ' Unlike CR_fFormatData, an unreadable date yields the text NULL instead of raising an
        ' error.
        Assert.Equal("NULL", biblioteca.CR_fFormatDataEdit("sem data", 0))
    End Sub

    <Fact>
    Public Sub Competencia()
        ' Input is year then month: empty or non-numeric text is invalid, 1700 is a rejected year
        ' and 13 a rejected month.
        Assert.Equal(crEnumValCompetencia.cr0CompetValida, biblioteca.CR_fValidaCompetencia("202012"))
        Assert.Equal(crEnumValCompetencia.cr1CompetInvalida, biblioteca.CR_fValidaCompetencia(""))
        Assert.Equal(crEnumValCompetencia.cr1CompetInvalida, biblioteca.CR_fValidaCompetencia("abcdef"))
        Assert.Equal(crEnumValCompetencia.cr2CompetAnoInvalido, biblioteca.CR_fValidaCompetencia("170012"))
        Assert.Equal(crEnumValCompetencia.cr3CompetMesInvalido, biblioteca.CR_fValidaCompetencia("202013"))
        ' A valid period expands to the first day of its month; an invalid one gives Nothing.
        Assert.Equal(#12/1/2020#, biblioteca.CR_fExtendCompetencia("202012"))
        Assert.Equal(Nothing, biblioteca.CR_fExtendCompetencia("202013"))
    End Sub

    <Fact>
    Public Sub ValidaMatricula()
        ' Empty text and zero fail; 2147483645 fails although it fits in an Integer, and
        ' 3000000000 lies beyond that range.
        Assert.True(biblioteca.CR_fValidaMatricula("123"))
        Assert.False(biblioteca.CR_fValidaMatricula(""))
        Assert.False(biblioteca.CR_fValidaMatricula("0"))
        Assert.False(biblioteca.CR_fValidaMatricula("2147483645"))
        Assert.False(biblioteca.CR_fValidaMatricula("3000000000"))
    End Sub

    <Fact>
    Public Sub FormataValor()
        ' Dot-decimal and dot-grouped input both end as "1234,56": grouping is dropped and a comma
        ' marks decimals.
        Assert.Equal("1234,56", biblioteca.CR_fFormataValor("1234.56"))
        Assert.Equal("1234,56", biblioteca.CR_fFormataValor("1.234,56"))
        ' The stray zero before the minus sign is absorbed, leaving "-5,5"; DBNull and empty text
        ' give "0".
        Assert.Equal("-5,5", biblioteca.CR_fFormataValor("0-5,5"))
        Assert.Equal("0", biblioteca.CR_fFormataValor(DBNull.Value))
        Assert.Equal("0", biblioteca.CR_fFormataValor(""))
        ' A Field is read through its Value, so comma-grouped "1,234.5" becomes "1234,5".
        Assert.Equal("1234,5", biblioteca.CR_fFormataValor(New InternalField(DataTypeEnum.adVarChar, "1,234.5")))
    End Sub

    <Fact>
    Public Sub DesformatVlr()
        ' The reverse of CR_fFormataValor: a dot marks decimals and grouping goes, so "1.234" is
        ' read as one thousand two hundred thirty-four.
        Assert.Equal("1234.56", biblioteca.CR_DesformatVlr("1.234,56"))
        Assert.Equal("1234", biblioteca.CR_fDesformatVlr("1.234"))
        Assert.Equal("0", biblioteca.CR_fDesformatVlr(""))
        Assert.Equal("0", biblioteca.CR_fDesformatVlr(Nothing))
        Assert.Equal("9876.5", biblioteca.CR_fDesformatVlr(New InternalField(DataTypeEnum.adVarChar, "9.876,5")))
        ' An empty, Nothing or null numeric field all give "0".
        Assert.Equal("0", biblioteca.CR_fDesformatVlr(New InternalField(DataTypeEnum.adNumeric, DBNull.Value)))
    End Sub

    <Fact>
    Public Sub Trunca()
        ' Cuts instead of rounding: 12.345 keeps 12.34 with either separator, and a whole number
        ' gains no digits.
        Assert.Equal(12.34, biblioteca.CR_fTrunca("12,345", 2))
        Assert.Equal(12.34, biblioteca.CR_fTrunca("12.345", 2))
        Assert.Equal(12.0, biblioteca.CR_fTrunca("12", 2))
    End Sub

    <Fact>
    Public Sub ArredondaCalculo()
        ' Third argument picks the rule: 1 rounds up (2.3 to 3), 2 down (2.7 to 2), 3 to two
        ' places (2.345 to 2.35); 4 and 5 also use the first argument.
        Assert.Equal(3.0, biblioteca.CR_fArredondaCalculo(0, 2.3, 1))
        Assert.Equal(2.0, biblioteca.CR_fArredondaCalculo(0, 2.7, 2))
        Assert.Equal(2.35, biblioteca.CR_fArredondaCalculo(0, 2.345, 3))
        ' The last argument compares to ten decimal places, absorbing floating-point error in
        ' 2.66.
        Assert.Equal(2.66, biblioteca.CR_fArredondaCalculo(5, 12.34, 4), 10)
        Assert.Equal(1.23, biblioteca.CR_fArredondaCalculo(2, 1.23456, 5))
        Assert.Equal(0.0, biblioteca.CR_fArredondaCalculo(0, 0, 1))
    End Sub

    <Fact>
    Public Sub ConvMinParaCents()
        ' 1.3 is read as one and thirty minutes, giving 1.5; 1.75 comes back unchanged.
        Assert.Equal(1.5, biblioteca.CR_fConvMinParaCents(1.3))
        Assert.Equal(1.75, biblioteca.CR_fConvMinParaCents(1.75))
    End Sub

    <Fact>
    Public Sub Extenso()
        ' Thousands are joined by a comma, one unit takes the singular name, zero gives empty text
        ' and an exact million takes no "de".
        Assert.Equal("Um Mil, Duzentos e Cinqüenta Reais e Setenta e Cinco Centavos", biblioteca.CR_fExtenso(1250.75, "Reais", "Real"))
        Assert.Equal("Um Real", biblioteca.CR_fExtenso(1, "Reais", "Real"))
        Assert.Equal("", biblioteca.CR_fExtenso(0, "Reais", "Real"))
        Assert.Equal("Um Milhão Reais", biblioteca.CR_fExtenso(1000000, "Reais", "Real"))
    End Sub

    <Fact>
    Public Sub CalcDgCPF()
        ' The valid eleven-digit number fails once its last check digit changes; a short number
        ' fails.
        Assert.True(biblioteca.CR_fCalcDgCPF("52998224725"))
        Assert.False(biblioteca.CR_fCalcDgCPF("52998224724"))
        Assert.False(biblioteca.CR_fCalcDgCPF("5299822"))
    End Sub

    <Fact>
    Public Sub CalcDgPIS()
        Assert.True(biblioteca.CR_fCalcDgPIS("12056412545"))
        Assert.False(biblioteca.CR_fCalcDgPIS("12056412547"))
        Assert.False(biblioteca.CR_fCalcDgPIS(""))
    End Sub

    <Fact>
    Public Sub FormataCPFeCEP()
        Assert.Equal("529.982.247-25", biblioteca.CR_FormataCPF("52998224725"))
        Assert.Equal("01310-100", biblioteca.CR_FormataCEP("01310100"))
        ' Blank input is returned untouched rather than masked.
        Assert.Equal(" ", biblioteca.CR_FormataCPF(" "))
    End Sub

    <Fact>
    Public Sub LimpaTexto()
        ' Apostrophes become backticks in names but are doubled by CR_fCheckTexto, which also
        ' turns a pipe into an underscore.
        Assert.Equal("D`Ávila", biblioteca.CR_fQuoteEmpNome("D'Ávila"))
        Assert.Equal("a''b_c", biblioteca.CR_fCheckTexto("a'b|c"))
        Assert.Equal("50%% off", biblioteca.CR_fEscCaracter("50% off", "%"))
        ' The given character is doubled; blank input gives empty text, and a space as the
        ' character leaves "ab" unchanged.
        Assert.Equal("", biblioteca.CR_fEscCaracter(" ", "%"))
        Assert.Equal("ab", biblioteca.CR_fEscCaracter("ab", " "))
    End Sub

    <Fact>
    Public Sub AjustaDireita()
        ' Pads on the left to the width, with spaces unless a character is given; longer input is
        ' kept whole and empty input stays empty.
        Assert.Equal("   12", biblioteca.CR_fAjustaDireita("12", 5))
        Assert.Equal("00012", biblioteca.CR_fAjustaDireita("12", 5, "0"))
        Assert.Equal("123456", biblioteca.CR_fAjustaDireita("123456", 5))
        Assert.Equal("", biblioteca.CR_fAjustaDireita("", 5))
    End Sub

    <Fact>
    Public Sub EliminaAcentos()
        ' True also upper-cases the result.
        Assert.Equal("acao AEI", biblioteca.CR_fEliminaAcentos("ação ÁÉÍ", False))
        Assert.Equal("ACAO", biblioteca.CR_fEliminaAcentos("ação", True))
    End Sub

    <Fact>
    Public Sub DigitoELetra()
        Assert.True(biblioteca.CR_fIsDigito("5"))
        Assert.False(biblioteca.CR_fIsDigito("a"))
        Assert.True(biblioteca.CR_fIsLetra("b"))
        Assert.False(biblioteca.CR_fIsLetra("1"))
    End Sub

    <Fact>
    Public Sub Hexadecimal()
        ' Output has an even number of hex digits, so 10 gives "0A" and 256 "0100", and each value
        ' round-trips.
        Assert.Equal("0A", biblioteca.CR_fCDecimal2Hexa(10))
        Assert.Equal("0100", biblioteca.CR_fCDecimal2Hexa(256))
        Assert.Equal(10, biblioteca.CR_fCHex2Decimal("0A"))
        Assert.Equal(255, biblioteca.CR_fCHex2Decimal("FF"))
        Assert.Equal(4096, biblioteca.CR_fCHex2Decimal("1000"))
        For Each n As Integer In {15, 4096, 123456}
            Assert.Equal(n, biblioteca.CR_fCHex2Decimal(biblioteca.CR_fCDecimal2Hexa(n)))
        Next
        ' Single digits cover 0 to 15 only: 16 gives "*" and "G" gives -1.
        Assert.Equal("*", biblioteca.CR_fCDigDecHex(16))
        Assert.Equal(-1S, biblioteca.CR_fDigHexDec("G"))
    End Sub

    <Fact>
    Public Sub CheckRegSettings()
        ' Passes under pt-BR and raises 1011 under en-GB; the next test's constructor restores
        ' pt-BR on this thread.
        Assert.True(biblioteca.CR_f77CheckRegSettings())
        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-GB")
        Assert.Equal(1011, ErrNumber(Sub() biblioteca.CR_f77CheckRegSettings()))
    End Sub

    <Fact>
    Public Sub Licenca()
        ' An empty name or version gives empty text; otherwise the key is numeric and changes with
        ' the second argument.
        Assert.Equal("", biblioteca.CR_f76CalculaLicenca("", 0, 1, "7.7"))
        Assert.Equal("", biblioteca.CR_f76CalculaLicenca("Empresa", 0, 1, ""))
        Dim access As String = biblioteca.CR_f76CalculaLicenca("Empresa", 0, 1, "7.7")
        Assert.True(IsNumeric(access))
        Assert.NotEqual(access, biblioteca.CR_f76CalculaLicenca("Empresa", 3, 1, "7.7"))
        Assert.False(biblioteca.CR_f77ValidaChaveAtivacao("", 7, 1))
        Assert.False(biblioteca.CR_f77ValidaChaveAtivacao("Empresa", 0, 1))
        Assert.False(biblioteca.CR_f77ValidaChaveAtivacao("Empresa", 7, 0))
        Assert.False(biblioteca.CR_f77ValidaChaveAtivacao("Empresa", 7, 1))
    End Sub

    <Fact>
    Public Sub ComparaSenhas()
        ' Strings differing only in the second, fourth and sixth characters compare equal; a
        ' different last character does not.
        Assert.True(biblioteca.CR_f77ComparaSenhas("DxAyBzC", "DqAwBeC"))
        Assert.False(biblioteca.CR_f77ComparaSenhas("DxAyBzC", "DxAyBzD"))
    End Sub

    <Fact>
    Public Sub TextBoxValue()
        ' With a mask, the slashes are left out of the value; without one the plain text comes
        ' back.
        Dim box As New VB6MaskEdBox With {.Mask = "00/00/0000", .Text = "31122020"}
        Assert.Equal("31122020", CRBiblioteca.GetTextBoxValue(box))
        Assert.Equal("abc", CRBiblioteca.GetTextBoxValue(New VB6MaskEdBox With {.Text = "abc"}))
    End Sub

    <Fact>
    Public Sub DBValue()
        ' A null varchar gives empty text, null numeric types give 0, a null of any other type
        ' gives Nothing, and a real value comes back as stored.
        Assert.Equal("", CRBiblioteca.GetDBValue(New InternalField(DataTypeEnum.adVarChar, DBNull.Value)))
        For Each type In {DataTypeEnum.adInteger, DataTypeEnum.adSmallInt, DataTypeEnum.adNumeric}
            Assert.Equal(0, CRBiblioteca.GetDBValue(New InternalField(type, DBNull.Value)))
        Next
        Assert.Null(CRBiblioteca.GetDBValue(New InternalField(CType(7, DataTypeEnum), DBNull.Value)))
        Assert.Equal(42, CRBiblioteca.GetDBValue(New InternalField(DataTypeEnum.adInteger, 42)))
    End Sub
End Class
