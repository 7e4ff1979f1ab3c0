Imports System.IO
Imports System.Windows.Forms
Imports NPOI.HSSF.UserModel
Imports Xunit

Public Class ExcelTestFormTests
    ''' <summary>
    ''' Each test gets its own random .xls path in the temp folder, because xUnit creates a new
    ''' class instance for every fact.
    ''' </summary>
    Private ReadOnly FileName As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".xls")

    Private Function ShowForm() As ExcelTest.Form1
        Dim form As New ExcelTest.Form1
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub SelectFilePutsTheChosenPathInTheBox()
        Dim form As ExcelTest.Form1 = ShowForm()
        ' An empty file is written first so that the path typed into the dialog names a file that
        ' exists.
        File.WriteAllText(FileName, "")
        Dim types As String = ""
        ' Clicking Button1 blocks until its modal dialog closes. A timer started before the click
        ' therefore fires inside the dialog's message loop and answers it from there.
        Dim answer As New Timer With {.Interval = 300}
        AddHandler answer.Tick, Sub()
                                    answer.Stop()
                                    ' The form opened last is taken to be the dialog. Its first
                                    ' combo box holds the file-type text, and the path is typed
                                    ' into the focused control before Open is clicked.
                                    Dim dialog As Form = Application.OpenForms.Cast(Of Form).Last()
                                    types = dialog.Controls.OfType(Of ComboBox).First().Text
                                    dialog.ActiveControl.Text = FileName
                                    dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                                End Sub
        answer.Start()
        CType(form.Controls("Button1"), Button).PerformClick()
        Assert.Equal("Excel 2003 (*.xls)", types)
        Assert.Equal(FileName, form.Controls("TextBox1").Text)
        form.Close()
    End Sub

    <Fact>
    Public Sub ReadShowsW2AndX2()
        Dim book As New HSSFWorkbook
        ' Row 1 and cells 22 and 23 are zero-based, which makes them W2 and X2.
        Dim row = book.CreateSheet("First").CreateRow(1)
        row.CreateCell(22).SetCellValue(42.5)
        row.CreateCell(23).SetCellValue("open")
        ' The second sheet also has a value at W2, so the first assert shows that only the first
        ' sheet is read.
        book.CreateSheet("Second").CreateRow(1).CreateCell(22).SetCellValue("not read")
        Using stream As FileStream = File.Create(FileName)
            book.Write(stream)
        End Using

        Dim form As ExcelTest.Form1 = ShowForm()
        form.Controls("TextBox1").Text = FileName
        CType(form.Controls("Button2"), Button).PerformClick()
        Assert.Equal("42.5", form.Controls("Label3").Text)
        Assert.Equal("open", form.Controls("Label4").Text)

        ' X2 is removed and the same file is rewritten. Reading again must reload the file and
        ' show the now-empty cell as an empty label.
        row.RemoveCell(row.GetCell(23))
        Using stream As FileStream = File.Create(FileName)
            book.Write(stream)
        End Using
        CType(form.Controls("Button2"), Button).PerformClick()
        Assert.Equal("", form.Controls("Label4").Text)
        form.Close()
    End Sub
End Class
