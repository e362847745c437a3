' Stand-in for the VB6 support library (namespace VBLibrary) that CRBiblioteca was migrated onto,
' which no registry serves: only the members that CRBiblioteca calls, each doing VB6's work through
' the Visual Basic run-time or Windows Forms.
Imports System.Windows.Forms

Namespace VBLibrary

    Public Module VisualBasic6_Support
        Public Sub EnsureVB6LibraryInitialization()
        End Sub
    End Module

    Public Class VB6ObjectAttribute
        Inherits Attribute

        Public Sub New(ByVal progId As String)
            Me.ProgId = progId
        End Sub

        Public ReadOnly Property ProgId As String
    End Class

    Public Class VB6MaskEdBox
        Inherits MaskedTextBox

        ' The text without the mask's literals and prompt characters.
        Public ReadOnly Property ClipText As String
            Get
                Return MaskedTextProvider.ToString(False, False)
            End Get
        End Property
    End Class

    Public Module VB6Methods

        Public Function Len6(ByVal value As String) As Integer
            Return Len(value)
        End Function

        Public Function String6(ByVal count As Integer, ByVal character As String) As String
            Return StrDup(count, character)
        End Function

        Public Function Str6(ByVal value As Object) As String
            If TypeOf value Is String Then value = Val(value)
            Return Str(value)
        End Function

        Public Function CDate6(ByVal value As Object) As Date
            Return CDate(value)
        End Function

        Public Function Abs6(ByVal value As Double) As Double
            Return Math.Abs(value)
        End Function

        Public Function IsDate6(ByVal value As Object) As Boolean
            Return IsDate(value)
        End Function

        Public Sub DoEvents6()
            Application.DoEvents()
        End Sub

        ' VB6's Format: a date string is formatted as a date, a numeric string as a number.
        Public Function Format6(ByVal value As Object, ByVal style As String) As String
            If TypeOf value Is String AndAlso IsDate(value) Then
                value = CDate(value)
            ElseIf TypeOf value Is String AndAlso IsNumeric(value) Then
                value = CDbl(value)
            End If
            If TypeOf value Is Date Then Return CDate(value).ToString(DateStyle(style))
            Return Format(value, style)
        End Function

        ' VB6's "m" is the month, or the minutes right after an hour; "n" is the minutes.
        Private Function DateStyle(ByVal style As String) As String
            Dim result As String = ""
            Dim afterHour As Boolean = False
            Dim i As Integer = 0
            Do While i < style.Length
                Dim letter As Char = Char.ToLower(style(i))
                Dim count As Integer = 1
                Do While i + count < style.Length AndAlso Char.ToLower(style(i + count)) = letter
                    count += 1
                Loop
                Select Case letter
                    Case "m"c
                        result &= New String(If(afterHour, "m"c, "M"c), count)
                    Case "n"c
                        result &= New String("m"c, count)
                    Case Else
                        result &= style.Substring(i, count)
                End Select
                If Char.IsLetter(letter) Then afterHour = (letter = "h"c)
                i += count
            Loop
            Return result
        End Function

    End Module

    Public Module VB6VariantMethods

        Public Function IsNull6(ByVal value As Object) As Boolean
            Return IsDBNull(value)
        End Function

        Public Function IsMissing6(ByVal value As Object) As Boolean
            Return value Is Type.Missing
        End Function

    End Module

End Namespace
