''' <summary>
''' Runs hdproxy1.exe under mono against a temporary schedule file and checks which attributes it
''' changes. Each test writes the schedule with WriteSchedule, then runs the program or builds Form1
''' directly, then inspects the file and deletes it. The stub library reads the file that
''' EHIPROXY_SCHEDULE names. Run sets that variable on the child process, while the Fact sets it on
''' the test process itself.
''' </summary>
Public Class Form1Tests
    ' Item 42 comes first; every flag of both items is {0}.
    Private Const Schedule As String =
        "<RecordingScheduleItems>" &
        "<Item ID=""42"" HDTV=""{0}"" ATSCContent=""{0}"" DTV=""{0}"" ExpectedDeleteDate=""2027-01-31T20:00:00"" />" &
        "<Item ID=""7"" HDTV=""{0}"" ATSCContent=""{0}"" DTV=""{0}"" ExpectedDeleteDate=""2027-02-01T08:30:00"" />" &
        "</RecordingScheduleItems>"

    Private Shared Function WriteSchedule(ByVal flags As Boolean) As String
        Dim path As String = IO.Path.GetTempFileName()
        ' XmlConvert.ToString gives "true" or "false", the form the stub's getters parse; flags
        ' False fills all six flag attributes with "false".
        File.WriteAllText(path, String.Format(Schedule, XmlConvert.ToString(flags)))
        Return path
    End Function

    ' Starts hdproxy1.exe under mono, as a user does, on the schedule file and returns its exit code.
    ' Mono writes an exception that escapes Load to the output, where Windows shows it and waits.
    Private Shared Function Run(ByVal schedulePath As String, ByVal commandLine As String) As Integer
        Dim start As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hdproxy1.exe") & """ " & commandLine)
        start.UseShellExecute = False
        ' Redirecting output lets the empty-output assertion fail the test when mono prints an
        ' escaped exception.
        start.RedirectStandardOutput = True
        start.EnvironmentVariables("EHIPROXY_SCHEDULE") = schedulePath
        Using program As Process = Process.Start(start)
            ' A program still running after 60 seconds fails the test instead of blocking it.
            Assert.True(program.WaitForExit(60000))
            Assert.Equal("", program.StandardOutput.ReadToEnd())
            Return program.ExitCode
        End Using
    End Function

    <Theory>
    <InlineData("HDTV", "HDTV", True)>
    <InlineData("-HDTV", "HDTV", False)>
    <InlineData("ATSC", "ATSCContent", True)>
    <InlineData("-ATSC", "ATSCContent", False)>
    <InlineData("DTV", "DTV", True)>
    <InlineData("-DTV", "DTV", False)>
    Public Sub KeywordSetsOrClearsOnlyThatFlagOfThatItem(ByVal keyword As String, ByVal flag As String, ByVal value As Boolean)
        ' Starting every flag at the opposite value makes the write visible: for "-HDTV" value is
        ' False, so the file starts all "true" and only item 42's HDTV should become "false".
        Dim path As String = WriteSchedule(Not value)
        Dim expected As XDocument = XDocument.Load(path)
        ' First() is item 42 because Schedule lists it first.
        expected.Root.Elements().First().SetAttributeValue(flag, XmlConvert.ToString(value))
        Assert.Equal(0, Run(path, keyword & " 42"))
        ' Comparing whole documents also proves item 7 and the other flags were left alone.
        Assert.Equal(expected.ToString(), XDocument.Load(path).ToString())
        File.Delete(path)
    End Sub

    ' "HDTV  42" is handed on as one argument, the whole command line as Windows gives it.
    <Theory>
    <InlineData("")>
    <InlineData("FOO 42")>
    <InlineData("HDTV")>
    <InlineData("""HDTV  42""")>
    <InlineData("HDTV 0")>
    <InlineData("HDTV 99")>
    <InlineData("HDTV abc")>
    <InlineData("HDTV 99999999999")>
    Public Sub OtherCommandLinesChangeNothing(ByVal commandLine As String)
        Dim path As String = WriteSchedule(False)
        Dim before As String = File.ReadAllText(path)
        Assert.Equal(0, Run(path, commandLine))
        ' Raw text comparison catches any rewrite, even one that saves identical values.
        Assert.Equal(before, File.ReadAllText(path))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub GetItemReturnsTheItemWithThatIdOrNothing()
        Dim path As String = WriteSchedule(False)
        Environment.SetEnvironmentVariable("EHIPROXY_SCHEDULE", path)
        Using form As New Form1()
            Assert.Equal(#1/31/2027 8:00:00 PM#, form.GetItem(42).ExpectedDeleteDate)
            ' No item has ID 99, so ItemWithID returns Nothing.
            Assert.Null(form.GetItem(99))
        End Using
        File.Delete(path)
    End Sub
End Class
