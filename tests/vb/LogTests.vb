Imports System.IO
Imports Xunit

Public Class LogTests
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ''' <summary>
    ''' A fixed time keeps the date paths and the duplicate check predictable. The first test's Add
    ''' calls take no time, so it expects a path built from Now.
    ''' </summary>
    Private ReadOnly Day As New DateTime(2026, 3, 9, 10, 15, 0)

    <Fact>
    Public Sub WritesBufferedDatedLogWithHeader()
        Dim log As New priteVex.Log(Dir)
        log.Header = "TIME" & vbTab & "TYPE" & vbTab & "MESSAGE"
        log.Add("started")
        log.AddE("failed")
        log.AddI("ready")
        log.AddAT("look")
        ' Entries stay in the buffer until Dispose. After Dispose the buffer is empty and the
        ' year/month/day folders hold a yyyyMMdd.txt file.
        Assert.Contains(vbTab & "ERROR" & vbTab & "failed", log.GetBuffer())
        log.Dispose()

        Assert.Equal("", log.GetBuffer())
        Assert.True(File.Exists(Path.Combine(Dir, Now.ToString("yyyy"), Now.ToString("MM"), Now.ToString("dd"), Now.ToString("yyyyMMdd") & ".txt")))
        ' ToString gives the written text: five lines, which are the header plus four entries
        ' tagged NORMAL, ERROR, INFO and ATTENTION.
        Dim lines As String() = log.ToString().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Equal(5, lines.Length)
        Assert.Equal(log.Header, lines(0))
        Assert.EndsWith(vbTab & "NORMAL" & vbTab & "started", lines(1))
        Assert.EndsWith(vbTab & "INFO" & vbTab & "ready", lines(3))
        Assert.EndsWith(vbTab & "ATTENTION" & vbTab & "look", lines(4))
    End Sub

    <Fact>
    Public Sub BuildsPathFromDatePatterns()
        Dim log As New priteVex.Log(Dir, ".log")
        ' Braces hold date patterns and the bar splits folder levels. The folders are therefore
        ' "y" plus the year, then the month, and the file is "app_" plus the day with ".log".
        log.SubDirectory = "y{yyyy|MM}"
        log.FileNameFormat = "app_{dd}"
        log.Add(Day, "ETC", "one")
        log.Flush()
        Assert.True(File.Exists(Path.Combine(Dir, "y2026", "03", "app_09.log")))
        ' An entry one day later goes to a new file, so the path follows each entry's own time.
        log.Add(Day.AddDays(1), "ETC", "two")
        log.Flush()
        Assert.True(File.Exists(Path.Combine(Dir, "y2026", "03", "app_10.log")))
    End Sub

    <Fact>
    Public Sub SkipsALineEqualToTheLastOne()
        Dim log As New priteVex.Log(Dir)
        ' Only a repeat of the line just before it is dropped. The second line is skipped; the SQL
        ' line and the final ETC line both differ from their predecessor, leaving three lines.
        log.Add(Day, "ETC", "same")
        log.Add(Day, "ETC", "same")
        log.Add(Day, "SQL", "same")
        log.Add(Day, "ETC", "same")
        Assert.Equal(3, log.GetBuffer().Split({vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries).Length)
    End Sub

    <Fact>
    Public Sub FlushesPastCountOrLength()
        Dim log As New priteVex.Log(Dir)
        ' Two entries stay buffered, and the third passes the count of 2 and is flushed. With the
        ' count raised, the 40-character message pushes the buffer past 60 characters.
        log.AutoFlushLength = 1000
        log.AutoFlushCount = 2
        log.Add(Day, "A", "1")
        log.Add(Day, "A", "2")
        Assert.NotEqual("", log.GetBuffer())
        log.Add(Day, "A", "3")
        Assert.Equal("", log.GetBuffer())
        Assert.Contains("A" & vbTab & "3", log.ToString())

        log.AutoFlushCount = 100
        log.AutoFlushLength = 60
        log.Add(Day, "A", "short")
        Assert.NotEqual("", log.GetBuffer())
        log.Add(Day, "A", New String("x"c, 40))
        Assert.Equal("", log.GetBuffer())
    End Sub

    <Fact>
    Public Sub RaisesMsgOnlyWhenEnabled()
        Dim log As New priteVex.Log(Dir)
        Dim raised As New List(Of String)
        ' Nothing is raised before EnableMsgEvent is set. False as the fourth argument silences
        ' that one entry, so only "A:on" arrives.
        AddHandler log.RaiseMsg, Sub(t As DateTime, type As String, msg As String) raised.Add(type & ":" & msg)
        log.Add(Day, "A", "off")
        log.EnableMsgEvent = True
        log.Add(Day, "A", "on")
        log.Add(Day, "A", "quiet", False)
        Assert.Equal({"A:on"}, raised)
    End Sub
End Class
