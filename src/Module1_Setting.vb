Module Module1_Setting
    ' Bounds of the band selected in Form1.ComboBox1, in MHz, and the number of bands it lists.
    Public RXFQMin As Single
    Public RXFQMax As Single
    Public Com1Max As Integer
    ' True when the radio keeps its frequencies as decimal digits rather than hex.
    Public AgreementFlag As Boolean = False

    ''' <summary>
    ''' Text number num of the program's language, from the lines "number=text" of Language.txt
    ''' beside the program.
    ''' </summary>
    Function LangStr(ByVal num As Integer) As String
        For Each line As String In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Language.txt"))
            If line.StartsWith(num & "=") Then Return Mid(line, Len(num & "=") + 1)
        Next
        Return ""
    End Function

End Module
