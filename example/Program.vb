' Starts the library as its host programs do: by its ProgId, then hands on the values given.
' Usage: Example <cpf> <amount> <date dd/mm/yyyy>
Module Program
    Sub Main(ByVal args As String())
        Dim biblioteca As Object = CreateObject("LormeRel77.CRBiblioteca")
        Console.WriteLine("CR_f77CheckRegSettings: " & biblioteca.CR_f77CheckRegSettings())
        If args.Length < 3 Then
            Console.WriteLine("Usage: Example <cpf> <amount> <date dd/mm/yyyy>")
            Return
        End If
        Console.WriteLine("CR_fCalcDgCPF: " & biblioteca.CR_fCalcDgCPF(args(0)))
        Console.WriteLine("CR_FormataCPF: " & biblioteca.CR_FormataCPF(args(0)))
        Console.WriteLine("CR_fExtenso: " & biblioteca.CR_fExtenso(CDbl(args(1)), "Reais", "Real"))
        Dim dataValida As Boolean = biblioteca.CR_fIsDate(args(2))
        Console.WriteLine("CR_fIsDate: " & dataValida)
        If dataValida Then Console.WriteLine("CR_fFormatData: " & biblioteca.CR_fFormatData(args(2), 4))
    End Sub
End Module
