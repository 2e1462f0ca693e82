''' <summary>
''' The main window: the radio's channels in DGV, its settings below, and the password boxes.
''' </summary>
Public Class Form1
    Inherits Form

    Friend DGV As New DataGridView
    ' Flag columns: item 0 shows a clear bit, item 1 a set bit.
    Friend Column6, Column7, Column8, Column9, Column10, Column11, Column12 As New DataGridViewComboBoxColumn
    ' The band list, entries "MIN-MAX" in MHz.
    Friend WithEvents ComboBox1 As New ComboBox
    Friend ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6, ComboBox7, ComboBox8, ComboBox9, ComboBox10, ComboBox11 As New ComboBox
    Friend CheckBox1, CheckBox2 As New CheckBox
    ' The password boxes.
    Friend TextBox1, TextBox2 As New TextBox
    Friend WithEvents Button1 As New Button
    ' The ComboBox1 entry whose bounds are set when its selection changes.
    Friend CB1index As Integer
    ' The image file named at the start, the radio's stand-in.
    Private ImagePath As String

    Public Sub New()
        InitializeComponent()
        Com1Max = ComboBox1.Items.Count
        ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub InitializeComponent()
        For n = 1 To 5
            DGV.Columns.Add("Column" & n, "Column" & n)
        Next
        For Each column In {Column6, Column7, Column8, Column9, Column10, Column11, Column12}
            column.Name = "Column" & DGV.Columns.Count + 1
            column.HeaderText = column.Name
            column.Items.AddRange("OFF", "ON")
            DGV.Columns.Add(column)
        Next
        DGV.AllowUserToAddRows = False
        DGV.RowCount = 22
        DGV.Dock = DockStyle.Fill

        ComboBox1.Items.AddRange({"400-470", "400-480"})
        For Each box In {ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6, ComboBox9, ComboBox10}
            box.Items.AddRange(Split("0 1 2 3 4 5 6 7 8 9"))
        Next
        ComboBox7.Items.AddRange({"OFF", "ON"})
        ComboBox8.Items.AddRange(Split("0 1 2 3"))
        ComboBox11.Items.AddRange({"OFF", "ON"})
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32}
        For Each box In {ComboBox1, ComboBox2, ComboBox3, ComboBox4, ComboBox5, ComboBox6, ComboBox7, ComboBox8, ComboBox9, ComboBox10, ComboBox11}
            box.DropDownStyle = ComboBoxStyle.DropDownList
            box.Width = 70
            panel.Controls.Add(box)
        Next
        CheckBox1.Width = 20
        CheckBox2.Width = 20
        TextBox1.MaxLength = 8
        TextBox2.MaxLength = 8
        Button1.Text = "Write"
        panel.Controls.AddRange({CheckBox1, CheckBox2, TextBox1, TextBox2, Button1})

        Controls.Add(DGV)
        Controls.Add(panel)
        ClientSize = New Size(1300, 560)
        Text = "Analog1"
    End Sub

    ' ComboBox1's bounds come from the entry at CB1index, e.g. "400-470".
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim band() As String = Split(ComboBox1.Items(CB1index), "-")
        RXFQMin = band(0)
        RXFQMax = band(1)
    End Sub

    ' A band chosen by the user: CB1index takes the new index, and the bounds are set from it, since
    ' SelectedIndexChanged may come first, with the old CB1index.
    Private Sub ComboBox1_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles ComboBox1.SelectionChangeCommitted
        CB1index = ComboBox1.SelectedIndex
        ComboBox1_SelectedIndexChanged(sender, e)
    End Sub

    ' Analog1.exe IMAGE [bcd]: IMAGE, the radio's memory row after row, stands in for the radio.
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim args = My.Application.CommandLineArgs
        If args.Count = 0 Then Exit Sub
        ImagePath = args(0)
        Buffer.BlockCopy(IO.File.ReadAllBytes(ImagePath), 0, ReadData, 0, ReadData.Length)
        AgreementFlag = args.Count > 1 AndAlso args(1) = "bcd"
        ReadToLoad()
    End Sub

    ' Writes the password into ReadData and saves it back to the image.
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        WRITEMIMA()
        If ImagePath <> "" Then
            Dim image(ReadData.Length - 1) As Byte
            Buffer.BlockCopy(ReadData, 0, image, 0, image.Length)
            IO.File.WriteAllBytes(ImagePath, image)
        End If
        MsgboxCH(If(MIMACLEAR, "The password is cleared.", "The password is written."), MsgBoxStyle.Information)
    End Sub
End Class
