' The tests share ReadData, the settings and Form1, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class Form1Tests
    ' Form1 as the modules reach it: the default instance, new for each test.
    Private ReadOnly Property Form As Form1
        Get
            Return Analog1.My.MyProject.Forms.Form1
        End Get
    End Property

    ''' <summary>
    ''' Each test starts from a fresh default Form1, memory filled with 0xFF and hex frequencies, so
    ''' no test sees another's state.
    ''' </summary>
    Public Sub New()
        ' Clearing the default instance makes the next access to My.Forms.Form1 build a new form.
        Analog1.My.MyProject.Forms.Form1 = Nothing
        ' Every byte set to 0xFF stands for erased memory, which is why untouched rows such as
        ' grid row 5 stay empty after ReadToLoad.
        Buffer.BlockCopy(Enumerable.Repeat(CByte(&HFF), ReadData.Length).ToArray(), 0, ReadData, 0, ReadData.Length)
        AgreementFlag = False
    End Sub

    ' Programs grid row gridRow: frequency bytes 6, 5, 4, tone bytes 10, 9 and flag byte 11.
    Private Sub Channel(gridRow As Integer, freq As Integer, tone As Integer, flags As Integer)
        ' Each pair is a byte index and its value; And &HFF keeps only the low eight bits, so the
        ' shifts place the low, middle and high bytes of freq in bytes 4, 5 and 6.
        For Each pair In {({4, freq}), ({5, freq >> 8}), ({6, freq >> 16}), ({9, tone}), ({10, tone >> 8}), ({11, flags})}
            ReadData(gridRow + 5, pair(0)) = pair(1) And &HFF
        Next
    End Sub

    ' Columns 5 to 11 of a grid row, the flag bits 4, 3, 2, 0, 5, 6 and 7.
    Private Function Flags(gridRow As Integer) As String
        ' Enumerable.Range(5, 7) yields columns 5 through 11, the seven flag combo columns.
        Return String.Join(" ", From column In Enumerable.Range(5, 7) Select Form.DGV(column, gridRow).Value)
    End Function

    <Fact>
    Sub HexChannelsShowFrequencyTonesAndFlags()
        ' Hex 2A88D31 is 44600625 decimal, which the test expects shown as 446.00625.
        Channel(0, &H2A88D31, &H885, &H12)
        Channel(1, &H2A88D31, &H8013, &HA)
        Channel(2, &H2A88D31, &HC013, &H6)
        Channel(3, &H2A88D31, &HFFFF, &H3)
        Channel(4, &H2A88D31, &H885, &HE0)
        ' All four rows get identical data, so their differing ReadOnly state in column 6 comes
        ' from the row position alone.
        For Each gridRow In {6, 7, 13, 14}
            Channel(gridRow, &H2A88D31, &H885, 2)
        Next
        ReadToLoad()

        Assert.Equal("446.00625", Form.DGV(1, 0).Value)
        Assert.Equal({"88.5", "D023N", "D023I", "OFF", "OFF"}, From r In Enumerable.Range(0, 5) Select Form.DGV(2, r).Value)
        Assert.Equal({Nothing, Nothing, Nothing, Nothing, "OFF"}, From r In Enumerable.Range(0, 5) Select Form.DGV(4, r).Value)
        Assert.Equal("ON OFF OFF OFF OFF OFF OFF", Flags(0))
        Assert.Equal("OFF ON OFF OFF OFF OFF OFF", Flags(1))
        Assert.Equal("OFF OFF ON OFF OFF OFF OFF", Flags(2))
        Assert.Equal("OFF OFF OFF ON OFF OFF OFF", Flags(3))
        Assert.Equal("OFF OFF OFF OFF ON ON ON", Flags(4))
        Assert.True(Form.DGV(1, 0).ReadOnly And Form.DGV(7, 0).ReadOnly)
        Assert.Equal(Color.Gray, Form.DGV(7, 0).Style.BackColor)
        Assert.Equal({False, True, True, False}, From r In {6, 7, 13, 14} Select Form.DGV(6, r).ReadOnly)
        ' An erased channel stays empty and leaves the first band selected.
        Assert.Equal({Nothing, Nothing}, {Form.DGV(1, 5).Value, Form.DGV(2, 5).Value})
        Assert.False(Form.DGV(1, 5).ReadOnly)
        Assert.Equal(0, Form.ComboBox1.SelectedIndex)
    End Sub

    <Fact>
    Sub DecimalChannelsWithAgreementFlag()
        ' The flag is set before loading, so the same bytes are read as decimal digits rather than
        ' hex.
        AgreementFlag = True
        Channel(0, &H462500, &H885, 2)
        ReadToLoad()
        Assert.Equal("024.62500", Form.DGV(1, 0).Value)
        Assert.Equal("88.5", Form.DGV(2, 0).Value)
        Assert.Null(Form.DGV(1, 1).Value)
    End Sub

    <Fact>
    Sub FrequencyOutsideTheBandSelectsTheBandThatCoversIt()
        ' Hex 2D4CAE0 is 47500000, shown as 475.00000; this lies above 470 but within 480, so the
        ' second band is expected, and its bounds are expected in the settings module.
        Channel(0, &H2D4CAE0, &H885, 2)
        ReadToLoad()
        Assert.Equal("475.00000", Form.DGV(1, 0).Value)
        Assert.Equal(1, Form.ComboBox1.SelectedIndex)
        Assert.Equal({400.0F, 480.0F}, {Module1_Setting.RXFQMin, Module1_Setting.RXFQMax})
    End Sub

    <Fact>
    Sub SettingsFromRows31And32()
        ' Each triple is a memory row, a byte index and the value stored there.
        For Each cell In {({31, 4, &H5A}), ({31, 5, 3}), ({31, 6, 5}), ({31, 7, 1}), ({31, 8, 12}), ({31, 11, 2}), ({32, 5, 4}), ({32, 6, 7})}
            ReadData(cell(0), cell(1)) = cell(2)
        Next
        ReadToLoad()
        With Form
            Assert.Equal({True, False}, {.CheckBox1.Checked, .CheckBox2.Checked})
            ' ComboBox5's stored 12 is outside its list, so it falls back to item 0.
            Assert.Equal({3, 5, 1, 0, 2, 1, 2, 4, 7, 1}, From box In {.ComboBox2, .ComboBox3, .ComboBox4, .ComboBox5, .ComboBox6, .ComboBox7, .ComboBox8, .ComboBox9, .ComboBox10, .ComboBox11} Select box.SelectedIndex)
        End With
    End Sub

    ' Bytes 9 to 16 of row 32, the password, and byte 4 of row 33.
    Private Function Password() As Integer()
        ' Concat appends row 33's byte 4 after the eight password places.
        Return (From b In Enumerable.Range(9, 8) Select CInt(ReadData(32, b))).Concat({ReadData(33, 4)}).ToArray()
    End Function

    <Fact>
    Sub WriteMimaWritesTextBox1WhenTextBox2IsEmpty()
        Form.TextBox1.Text = "12345"
        WRITEMIMA()
        ' Digits land one per byte from byte 9, and the places after the last digit stay 0xFF.
        Assert.Equal({1, 2, 3, 4, 5, &HFF, &HFF, &HFF, 4}, Password())
    End Sub

    <Fact>
    Sub WriteMimaClearsWhenTheBoxesMatchElseWritesTextBox2()
        Form.TextBox1.Text = "1234"
        Form.TextBox2.Text = "1234"
        ' A non-0xFF byte is planted first, so the assertion shows that clearing overwrites every
        ' place.
        ReadData(32, 9) = 7
        WRITEMIMA()
        Assert.True(MIMACLEAR)
        Assert.Equal({&HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF, &HFF}, Password())

        ' TextBox1 still holds 1234, so the boxes now differ and TextBox2's digits are written.
        Form.TextBox2.Text = "987654"
        WRITEMIMA()
        Assert.False(MIMACLEAR)
        Assert.Equal({9, 8, 7, 6, 5, 4, &HFF, &HFF, 6}, Password())
    End Sub
End Class
