' Lets the user pick one .xls file with Button1, then Button2 loads it and shows two cells of its
' first worksheet in two labels.
Namespace ExcelTest
Public Class Form1

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        '入力の選択
        Dim openFileDialog1 As New OpenFileDialog()
        openFileDialog1.DefaultExt = "*.xls"
        openFileDialog1.Filter = "Excel 2003 (*.xls)|*.xls"
        openFileDialog1.Multiselect = False
        ' TextBox1 gets the path only on OK, so cancelling keeps the previous text for Button2 to
        ' load.
        If openFileDialog1.ShowDialog() = DialogResult.OK Then
            TextBox1.Text = openFileDialog1.FileName
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        Dim workbook As Infragistics.Excel.Workbook = Infragistics.Excel.Workbook.Load(TextBox1.Text) 'ワークブックをロード
        workbook.WindowOptions.ObjectDisplayStyle = Infragistics.Excel.ObjectDisplayStyle.ShowAll
        workbook.Precision = Infragistics.Excel.Precision.UseDisplayValues
        Dim sht As Infragistics.Excel.Worksheet = workbook.Worksheets.First()

        ' Rows and Cells are indexed from zero, so this reads the second row and columns 23 and 24
        ' (W and X).
        Dim row As Infragistics.Excel.WorksheetRow = sht.Rows(1)
        Dim value1 As Infragistics.Excel.WorksheetCell = row.Cells(22)
        Label3.Text = Convert.ToString(value1.Value)
        Dim value2 As Infragistics.Excel.WorksheetCell = row.Cells(23)
        Label4.Text = Convert.ToString(value2.Value)
    End Sub
End Class
End Namespace
