''' <summary>
''' Moves data between the memory image in ReadData and Form1's controls. ReadToLoad decodes each
''' channel row and the settings rows into the grid, check boxes and combo boxes, so ReadData must
''' already hold the image when it runs. WRITEMIMA goes the other way, encoding the password text
''' boxes into row 32 and byte (33,4), and reports through MIMACLEAR when both boxes hold the same
''' text.
''' </summary>
Module Module1_Read_Write
    ''' <summary>
    ''' WRITEMIMA sets this True when TextBox2 is non-empty and equals TextBox1, and False when it
    ''' is non-empty and different; an empty TextBox2 leaves it unchanged.
    ''' </summary>
    Public MIMACLEAR As Boolean = False
    ' The radio's memory, indexed (row, byte).
    Public ReadData(33, 16) As Byte

    ''' <summary>
    ''' Pads to two digits below 16, e.g. 10 gives "0A" and 255 gives "FF"; values above 255 give
    ''' more digits.
    ''' </summary>
    Function NUMtoHEX(ByVal num As Integer) As String
        If num < 16 Then
            NUMtoHEX = Replace("0" & Hex(num), " ", "")
        Else
            NUMtoHEX = Replace(Hex(num), " ", "")
        End If
    End Function

    ''' <summary>
    ''' Gives the three octal digits of a DCS code, e.g. 19 gives "023".
    ''' </summary>
    Function TenToEight(ByVal num As Integer) As String
        ' Only the last three octal digits are kept, so 512 ("1000") gives "000".
        TenToEight = Right("00" & Oct(num), 3)
    End Function

    ''' <summary>
    ''' Gives the byte kept for one password character: a digit gives its value, 0 to 9.
    ''' </summary>
    Function MCodeWRITE(ByVal c As String) As Byte
        ' Val reads leading digits only, so a non-digit character such as "A" is stored as 0.
        MCodeWRITE = Val(c)
    End Function

    Public Sub ReadToLoad()
        Dim i As Integer
        Dim i1 As Integer
        Dim CH As String
        Dim Rx As String
        Dim CT2 As Byte

        ' Grid row i is taken from memory row i + 5, so at most 29 grid rows fit before row 33 is
        ' passed.
        For i = 0 To Form1.DGV.Rows.Count - 1
            i1 = i + 5
            ' Bytes 6, 5 and 4 are joined high byte first behind "02"; e.g. bytes 6 = &H46, 5 =
            ' &H25, 4 = &H00 give "02462500".
            CH = "02" + NUMtoHEX(ReadData(i1, 6)) + NUMtoHEX(ReadData(i1, 5)) + NUMtoHEX(ReadData(i1, 4))
            CT2 = (ReadData(i1, 11) And &H2) \ &H2
            ' With AgreementFlag the eight characters are read as decimal digits ("02462500" gives
            ' 24.625); otherwise they are read as one hexadecimal number (&H02462500 = 38151424,
            ' giving 381.51424).
            If AgreementFlag Then
                If InStr(1, CH, "FF") Then Form1.DGV(1, i).Value = Nothing : GoTo X
                Dim res As Single = Val(CH) / 100000
                If res >= Module1_Setting.RXFQMin And res <= Module1_Setting.RXFQMax Then
                Else
                    ' Nothing in the loop itself changes RXFQMin or RXFQMax, so the early exit
                    ' fires only if setting CB1index or SelectedIndex changes them; otherwise the
                    ' loop ends with index Com1Max - 1 selected.
                    For ji = 0 To Module1_Setting.Com1Max - 1
                        Form1.CB1index = ji

                        Form1.ComboBox1.SelectedIndex = ji
                        If res >= Module1_Setting.RXFQMin And res <= Module1_Setting.RXFQMax Then Exit For
                    Next
                End If
                ' The frequency is written whether or not a matching range was found, e.g. 24.625
                ' shows as "024.62500".
                Form1.DGV(1, i).Value = Format((Val(CH) / 100000), "000.00000")
            Else
                If CH = "02FFFFFF" Then Form1.DGV(1, i).Value = Nothing : GoTo X
                Dim res As Single = CDbl("&H" + CH) / 100000
                If res >= Module1_Setting.RXFQMin And res <= Module1_Setting.RXFQMax Then
                Else
                    For ji = 0 To Module1_Setting.Com1Max - 1
                        Form1.CB1index = ji

                        Form1.ComboBox1.SelectedIndex = ji
                        If res >= Module1_Setting.RXFQMin And res <= Module1_Setting.RXFQMax Then Exit For
                    Next
                End If
                Form1.DGV(1, i).Value = Format((CDbl("&H" + CH) / 100000), "000.00000")
            End If
            If Form1.DGV(1, i).Value <> Nothing Then
                ' Bytes 10 and 9 form a four-digit tone word, high byte first; "FFFF" means no
                ' tone.
                If CT2 <> 0 Then
                    Rx = NUMtoHEX(ReadData(i1, 10)) & NUMtoHEX(ReadData(i1, 9))
                    If Rx = "FFFF" Then
                        Form1.DGV(2, i).Value = "OFF"
                    Else
                        ' The first digit picks the format: with 8 or C the last three digits are
                        ' a DCS code, e.g. "8013" gives &H013 = 19, then "023", then "D023N" (C
                        ' gives the "I" suffix); any other first digit is read as decimal tenths,
                        ' e.g. "0885" gives "88.5".
                        If Left(Rx, 1) = "0" Then
                            Rx = Format(Val(Rx) / 10, "0.0")
                        ElseIf Left(Rx, 1) = "8" Then
                            Rx = Replace("D" & TenToEight(Val("&H" + Mid(Rx, 2, 3))) & "N", " ", "")
                        ElseIf Left(Rx, 1) = "C" Then
                            Rx = Replace("D" & TenToEight(Val("&H" + Mid(Rx, 2, 3))) & "I", " ", "")
                        Else
                            Rx = Format(Val(Rx) / 10, "0.0")
                        End If
                        Form1.DGV(2, i).Value = Rx
                    End If
                Else
                    Form1.DGV(2, i).Value = LangStr(1423)
                    Form1.DGV(4, i).Value = LangStr(1423)
                End If

                ' Each remaining bit of byte 11 selects item 0 or 1 of its column: &H10, &H8, &H4,
                ' &H1, &H20, &H40 and &H80 feed columns 5 to 11 in that order, while &H2 is CT2
                ' above.
                Form1.DGV(5, i).Value = Form1.Column6.Items((ReadData(i1, 11) And &H10) \ &H10)
                Form1.DGV(6, i).Value = Form1.Column7.Items((ReadData(i1, 11) And &H8) \ &H8)
                Form1.DGV(7, i).Value = Form1.Column8.Items((ReadData(i1, 11) And &H4) \ &H4)
                Form1.DGV(8, i).Value = Form1.Column9.Items((ReadData(i1, 11) And &H1) \ &H1)
                Form1.DGV(9, i).Value = Form1.Column10.Items((ReadData(i1, 11) And &H20) \ &H20)
                Form1.DGV(10, i).Value = Form1.Column11.Items((ReadData(i1, 11) And &H40) \ &H40)
                Form1.DGV(11, i).Value = Form1.Column12.Items((ReadData(i1, 11) And &H80) \ &H80)

                Form1.DGV(1, i).ReadOnly = True
                Form1.DGV.Rows(i).Cells(1).Style.BackColor = Color.Gray
                Form1.DGV(7, i).ReadOnly = True
                Form1.DGV.Rows(i).Cells(7).Style.BackColor = Color.Gray

                ' Rows 7 to 13 also lock column 6.
                If i > 6 And i < 14 Then
                    Form1.DGV(6, i).ReadOnly = True
                    Form1.DGV.Rows(i).Cells(6).Style.BackColor = Color.Gray
                End If
            End If
X:
        Next i

        With Form1
            ' Byte (31,4) packs several settings: bit &H2 and bit &H1 the two check boxes, bits
            ' &HC ComboBox8 (0 to 3), bit &H40 ComboBox7 and bit &H10 ComboBox11; any non-zero
            ' masked value counts as checked.
            .CheckBox1.Checked = (ReadData(31, 4) And &H2)
            .CheckBox2.Checked = (ReadData(31, 4) And &H1)
            ' A stored value past a combo's last item throws on SelectedIndex, e.g. &HFF with ten
            ' items, and the Catch falls back to index 0.
            Try
                .ComboBox8.SelectedIndex = ((ReadData(31, 4) And &HC) \ &H4)
            Catch
                .ComboBox8.SelectedIndex = 0
            End Try
            Try
                .ComboBox7.SelectedIndex = ((ReadData(31, 4) And &H40) \ &H40)
            Catch
                .ComboBox7.SelectedIndex = 0
            End Try
            Try
                .ComboBox2.SelectedIndex = ReadData(31, 5)
            Catch
                .ComboBox2.SelectedIndex = 0
            End Try
            Try
                .ComboBox3.SelectedIndex = ReadData(31, 6)
            Catch
                .ComboBox3.SelectedIndex = 0
            End Try
            Try
                .ComboBox4.SelectedIndex = ReadData(31, 7)
            Catch
                .ComboBox4.SelectedIndex = 0
            End Try
            Try
                .ComboBox5.SelectedIndex = ReadData(31, 8)
            Catch
                .ComboBox5.SelectedIndex = 0
            End Try
            Try
                .ComboBox9.SelectedIndex = ReadData(32, 5)
            Catch ex As Exception
                .ComboBox9.SelectedIndex = 0
            End Try
            Try
                .ComboBox10.SelectedIndex = ReadData(32, 6)
            Catch ex As Exception
                .ComboBox10.SelectedIndex = 0
            End Try
            Try
                .ComboBox6.SelectedIndex = ReadData(31, 11)
            Catch ex As Exception
                .ComboBox6.SelectedIndex = 0
            End Try
            Try
                .ComboBox11.SelectedIndex = ((ReadData(31, 4) And &H10) \ &H10)
            Catch ex As Exception
                .ComboBox11.SelectedIndex = 0
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Password digits go one per byte into (32,9) to (32,16), with &amp;HFF marking unused places,
    ''' and (33,4) mirrors (32,12), the fourth character.
    ''' </summary>
    Public Sub WRITEMIMA()
        Dim ji As Integer
        If Form1.TextBox2.Text = "" Then
            For ji = 1 To 8   'clear all
                ReadData(32, ji + 8) = &HFF
            Next
            ReadData(33, 4) = &HFF
            Dim le As Integer = Len(Form1.TextBox1.Text)
            ' The text must be at most eight characters, since a ninth would index byte 17, past
            ' the array's upper bound of 16.
            For gu = 1 To le
                ReadData(32, 8 + gu) = MCodeWRITE(Mid(Form1.TextBox1.Text, gu, 1))
            Next

            ' With fewer than four characters (32,12) is still &HFF, so (33,4) stays &HFF; "1234"
            ' gives bytes 1, 2, 3, 4 and (33,4) = 4.
            ReadData(33, 4) = ReadData(32, 12)
        Else
            For ji = 1 To 8   'clear all
                ReadData(32, ji + 8) = &HFF
            Next
            ReadData(33, 4) = &HFF
            ' Identical boxes leave all eight bytes and (33,4) at &HFF, because the clearing above
            ' has already run before the exit.
            If Form1.TextBox1.Text = Form1.TextBox2.Text Then MIMACLEAR = True : Exit Sub Else MIMACLEAR = False
            Dim le As Integer = Len(Form1.TextBox2.Text)
            For gu = 1 To le
                ReadData(32, 8 + gu) = MCodeWRITE(Mid(Form1.TextBox2.Text, gu, 1))
            Next
            ReadData(33, 4) = ReadData(32, 12)
        End If


    End Sub


End Module
