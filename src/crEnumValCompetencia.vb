''' <summary>
''' Result codes of CR_fValidaCompetencia: zero when valid, otherwise which part failed.
''' </summary>
Public Enum crEnumValCompetencia
    cr0CompetValida = 0
    cr1CompetInvalida = 1
    cr2CompetAnoInvalido = 2
    cr3CompetMesInvalido = 3
End Enum
