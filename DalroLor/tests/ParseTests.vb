Imports System.IO
Imports System.Text.RegularExpressions

' Runs DalroLor as Form1 sets it going, in a folder of its own: the profile's hold and backup
' files and the run's own files (processing.txt, cmelog.txt) land there.
Public Class ParseTests

    ''' <summary>
    ''' Time zone, weekday and date that follow every clock time in the syslog fixtures, so that
    ''' each leg falls on 01/05/2026.
    ''' </summary>
    Private Const Day5 As String = " EST Mon Jan 5 2026"
    ''' <summary>
    ''' Leg A is 1001, from 10:00:00 to 10:05:00. The TWC feature line ties its fcid AAA1 to bguid
    ''' BBB2 and carries account code 4411.
    ''' </summary>
    Private ReadOnly legA As String = CallLine("AAA1", "10:00:00.000", "1001", "10:05:00.000")
    Private ReadOnly twcAB As String = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:TWC,ft:10:00:05.000" & Day5 & ",cgn:1001,cdn:2002,,fid:77,fcid:AAA1,,bguid:BBB2,AccountCode:4411"
    Private ReadOnly legB As String = CallLine("BBB2", "10:00:05.000", "2002", "10:07:00.000")
    Private ReadOnly legC As String = CallLine("CCC3", "10:10:00.000", "3003", "10:12:00.000")
    ''' <summary>
    ''' The one record expected from legs A and B. It starts at A's setup, 10:00:00, and ends at B's
    ''' disconnect, 10:07:00. It names 1001 and 2002 and code 4411, then lists 2002 with B's setup
    ''' time, 10:00:05.
    ''' </summary>
    Private Const RecordAB As String = "01/05/2026 10:00:00.000|01/05/2026 10:07:00.000,1001,2002*4411*2002#01/05/2026 10:00:05.000"
    ''' <summary>
    ''' The hold entry that leg C leaves, since no feature line joins it to another leg. Its ID is
    ''' padded to 32 characters.
    ''' </summary>
    Private ReadOnly heldC As String = Id("CCC3") & "|01/05/2026 10:10:00.000##3003|TWC" & Id("CCC3") & "|TWC" & Id("CCC3") & ", callRec|01/05/2026 10:10:00.000|01/05/2026 10:12:00.000|"

    ''' <summary>
    ''' Collects each value that updateProgressBar raises. The tests check the counts step by step.
    ''' </summary>
    Private progress As New List(Of Integer)
    Private completed As Boolean

    ''' <summary>
    ''' Held entries store connection IDs left-padded with zeros to 32 characters, so the expected
    ''' hold lines are built with this.
    ''' </summary>
    Private Shared Function Id(ByVal s As String) As String
        Return s.PadLeft(32, "0"c)
    End Function

    ''' <summary>
    ''' Setup and connect times are the same here, so the result does not depend on useConnectTime.
    ''' </summary>
    Private Shared Function CallLine(ByVal conn As String, ByVal setup As String, ByVal peer As String, ByVal disconnect As String) As String
        Return "Jan  5 10:20:00 cme 12: %VOIPAAA-5-VOIP_CALL_HISTORY: CallLegType 1, ConnectionId " & conn & ", SetupTime " & setup & Day5 & ", PeerAddress " & peer & ",,,, ConnectTime " & setup & Day5 & ", DisconnectTime " & disconnect & Day5 & ", CallOrigin 1,,,,,,"
    End Function

    ' A RADIUS accounting record of 124 fields for one leg, with a TWC feature naming its partner.
    Private Shared Function RadiusLine(ByVal conn As String, ByVal peer As String, ByVal setup As String, ByVal connect As String, ByVal disconnect As String, ByVal partner As String) As String
        ' Indices 0 to 123 give the 124 fields. Fields that are never set stay Nothing and join as
        ' empty fields.
        Dim f(123) As String
        f(4) = conn : f(5) = peer : f(7) = setup & Day5 : f(9) = connect & Day5 : f(10) = disconnect & Day5
        f(13) = "originate" : f(32) = "4411" : f(112) = "TWC" : f(114) = "1001" : f(115) = "2002" : f(117) = "77" : f(118) = partner
        Return String.Join(",", f)
    End Function

    Private Shared Sub NewFolder()
        ' Each call makes a uniquely named temp folder current, so the relative names that the
        ' parser uses start empty and no earlier run can leak in.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
    End Sub

    Private Sub Parse(ByVal lines As String(), Optional ByVal useConnectTime As String = "")
        ' Passing Nothing leaves calls.txt unwritten, so the parser sees a missing input file.
        If lines IsNot Nothing Then File.WriteAllText("calls.txt", String.Join(vbCrLf, lines) & vbCrLf)
        Dim parser As New DalroLor.DalroLor
        AddHandler parser.updateProgressBar, Sub(n) progress.Add(n)
        AddHandler parser.ParseComplete, Sub() completed = True
        ' All three names are relative, so they resolve in the folder from NewFolder. The profile
        ' "site" gives site_hld.txt and site_bak.txt.
        parser.inputFile = "calls.txt"
        parser.profile = "site"
        parser.outputFile = "records.txt"
        parser.useConnectTime = useConnectTime
        ' The assertions that follow Parse rely on startParse having finished and raised its
        ' events before it returns.
        parser.startParse()
    End Sub

    Private Shared Function Lines(ByVal name As String) As String()
        ' Splitting on CRLF with RemoveEmptyEntries drops the empty piece after the final line
        ' ending.
        Return File.ReadAllText(name).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    <Fact>
    Public Sub SyslogLegsLinkedByTWCGiveOneRecordAndHoldTheRest()
        NewFolder()
        Dim input = {legA, twcAB, legB, legC}
        Parse(input)

        ' Only A and B are joined. C has no linking feature and goes to the hold file instead.
        Assert.Equal({RecordAB}, Lines("records.txt"))
        Assert.Equal({heldC}, Lines("site_hld.txt"))
        ' The backup must start with a line ending, then a banner of equals signs around some
        ' text, then a blank line, then the input exactly as written.
        Assert.Matches("^\r\n=+[^\r\n]+=+\r\n\r\n" & Regex.Escape(String.Join(vbCrLf, input) & vbCrLf) & "$", File.ReadAllText("site_bak.txt"))
        ' Neither the input file nor the working copy survives the run.
        Assert.False(File.Exists("calls.txt"))
        Assert.False(File.Exists("processing.txt"))
        ' One progress step per input line, counted from 1.
        Assert.Equal({1, 2, 3, 4}, progress)
        Assert.True(completed)

        ' A single-digit day may be padded with a second space.
        NewFolder()
        Parse(Array.ConvertAll(input, Function(l) l.Replace("Jan 5 2026", "Jan  5 2026")))
        Assert.Equal({RecordAB}, Lines("records.txt"))
    End Sub

    <Fact>
    Public Sub RadiusLinesAreConvertedToTheSameRecord()
        NewFolder()
        Dim input = {RadiusLine("AAA1", "1001", "10:00:00.000", "10:00:01.000", "10:05:00.000", "BBB2"),
                     RadiusLine("BBB2", "2002", "10:00:05.000", "10:00:06.000", "10:07:00.000", "AAA1")}
        Parse(input)
        Assert.Equal({RecordAB}, Lines("records.txt"))
        ' Accounting lines are counted by the lines they expand into, so two input lines report
        ' four steps.
        Assert.Equal({1, 2, 3, 4}, progress)

        NewFolder()
        Parse(input, "1")
        ' With useConnectTime set to "1", the start time and B's join time come from the connect
        ' fields, 10:00:01 and 10:00:06, instead of setup.
        Assert.Equal({"01/05/2026 10:00:01.000|01/05/2026 10:07:00.000,1001,2002*4411*2002#01/05/2026 10:00:06.000"}, Lines("records.txt"))

        ' A transfer record of 121 fields lacks the fields its line is built from, and gives no line.
        NewFolder()
        ' Joining only fields 0 to 120 cuts the line to 121 fields. The Replace turns field 112
        ' from TWC into CXFER.
        Parse({String.Join(",", input(0).Split(","c), 0, 121).Replace(",TWC,", ",CXFER,"), input(0), input(1)})
        Assert.Equal({RecordAB}, Lines("records.txt"))
    End Sub

    <Fact>
    Public Sub LegHeldByOneRunIsCompletedByTheNext()
        NewFolder()
        Parse({legA, twcAB, legC})
        ' After the first run, A and C are both only held and no record file exists yet.
        Assert.False(File.Exists("records.txt"))
        Assert.Equal(2, Lines("site_hld.txt").Length)

        ' The same folder keeps site_hld.txt, so B in the second run finds A waiting.
        Parse({legB})
        Assert.Equal({RecordAB}, Lines("records.txt"))
        Assert.Equal({heldC}, Lines("site_hld.txt"))
    End Sub

    <Fact>
    Public Sub FeatureLinesLeaveTheHoldEntriesTheirRoutinesBuild()
        NewFolder()
        ' Template slots: {0} is the feature name, {1} the number that makes the fid, fcid and
        ' bguid of each line unique.
        Dim feat = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:{0},ft:10:00:00.000" & Day5 & ",,fid:F{1},"
        Dim forward = "fcid:X{1},,,,fwder:1001,fwdee:2002,fwdto:3003,frm:1001,bguid:G{1}"
        Dim transfer = "xconsID:Y{1},fcid:X{1},,,,Xor:1001,Xee:2002,Xto:3003,bguid:G{1}"
        Parse({String.Format(feat & forward & ",AccountCode:55", "CFA", 1),
               String.Format(feat & transfer, "BXFER", 2),
               String.Format(feat & forward, "CFNA", 3),
               String.Format(feat & forward, "CFBY", 4),
               String.Format(feat & transfer, "CXFER", 5),
               String.Format(feat & forward & ",FEATURE_VSA=fn:TWC,ft:10:00:00.000" & Day5 & ",cgn:1001,cdn:2002,,fid:F6,fcid:P6,,bguid:Q6", "CFA", 6)})

        Dim X = Function(n) Id("X" & n), G = Function(n) Id("G" & n)
        Dim times = "|01/05/2026 10:00:00.000|01/05/2026 10:00:00.000|"
        Dim codes = "|01/05/2026 10:00:00.000#1001#3003|"
        Assert.Equal({X(1) & "," & G(1) & codes & "F1,TWC" & X(1) & ",TWC" & G(1) & "|F1,TWC" & X(1) & ",TWC" & G(1) & times & "55",
                      X(2) & "," & G(2) & codes & "BX" & X(2) & "-" & G(2) & ",TWC" & X(2) & ",TWC" & G(2) & "|" & X(2) & ",TWC" & X(2) & ",TWC" & G(2) & times,
                      X(3) & "," & G(3) & codes & "TWC" & G(3) & "|F3,TWC" & X(3) & ",TWC" & G(3) & times,
                      X(4) & "," & G(4) & codes & "|F4,TWC" & X(4) & ",TWC" & G(4) & times,
                      X(5) & "," & G(5) & codes & "TWC" & X(5) & ",TWC" & G(5) & "|Y5,TWC" & X(5) & ",TWC" & G(5) & times,
                      Id("P6") & "," & Id("Q6") & "," & X(6) & codes & "F6,TWC" & X(6) & "|F6,TWC" & Id("P6") & ",TWC" & Id("Q6") & ",TWC" & X(6) & times},
                     Lines("site_hld.txt"))

        ' Lines cut short of the fields that their routines read leave those fields empty.
        NewFolder()
        Parse({String.Format(feat & "fcid:X{1},,,,fwder:1001", "CFA", 7),
               String.Format(feat & "xconsID:Y{1},fcid:X{1},,,,Xor:1001", "BXFER", 8),
               String.Format(feat & "fcid:X{1}", "CFNA", 9),
               String.Format(feat & "fcid:X{1},,,,fwder:1001", "CFBY", 10),
               String.Format(feat & "xconsID:Y{1},fcid:X{1}", "CXFER", 11)})
        ' With fwdto and Xto absent, the target after the second # is empty. With fwder also
        ' absent, both parts are empty.
        Dim day = "|01/05/2026 10:00:00.000#"
        Assert.Equal({X(7) & "," & day & "1001#|F7,TWC" & X(7) & "|F7,TWC" & X(7) & times,
                      X(8) & "," & day & "1001#|BX" & X(8) & "-,TWC" & X(8) & "|" & X(8) & ",TWC" & X(8) & times,
                      X(9) & "," & day & "#||F9,TWC" & X(9) & times,
                      X(10) & "," & day & "1001#||F10,TWC" & X(10) & times,
                      X(11) & "," & day & "#|TWC" & X(11) & "|Y11,TWC" & X(11) & times},
                     Lines("site_hld.txt"))
    End Sub

    <Fact>
    Public Sub ArrivingLegTakesItsIdFromItsOwnHeldLegOnly()
        NewFolder()
        Dim cfa = "%VOIPAAA-5-VOIP_FEAT_HISTORY: FEAT_VSA=fn:CFA,ft:10:00:00.000" & Day5 & ",,fid:F{0},fcid:X{0},,,,fwder:1001,fwdee:2002,fwdto:3003,frm:1001,bguid:G{0}"
        ' Leg 1 arrives twice around leg 12. Its second arrival clears F1 from leg 1's own entry,
        ' which then comes after leg 12's entry.
        Parse({String.Format(cfa, 1), String.Format(cfa, 12), String.Format(cfa, 1)})
        Dim legs = Function(n) Id("X" & n) & "," & Id("G" & n) & "|01/05/2026 10:00:00.000#1001#3003|"
        Dim twc = Function(n) "TWC" & Id("X" & n) & ",TWC" & Id("G" & n)
        Dim times = "|01/05/2026 10:00:00.000|01/05/2026 10:00:00.000|"
        Assert.Equal({legs(12) & "F12," & twc(12) & "|F12," & twc(12) & times,
                      legs(1) & twc(1) & "|F1," & twc(1) & times},
                     Lines("site_hld.txt"))

        ' Another held leg pending the same ID keeps it.
        NewFolder()
        ' Both preloaded entries pend F1. Only the one whose own IDs match the arriving line loses
        ' it.
        File.WriteAllText("site_hld.txt", legs(5) & "F1|F1" & times & vbCrLf & legs(1) & "F1," & twc(1) & "|F1," & twc(1) & times & vbCrLf)
        Parse({String.Format(cfa, 1)})
        Assert.Equal({legs(5) & "F1|F1" & times, legs(1) & twc(1) & "|F1," & twc(1) & times}, Lines("site_hld.txt"))
    End Sub

    <Fact>
    Public Sub MissingInputFileWritesNothingAndCompletes()
        NewFolder()
        Parse(Nothing)
        ' Nothing is written, not even a backup or hold file.
        Assert.Empty(Directory.GetFileSystemEntries("."))
        Assert.Empty(progress)
        Assert.True(completed)
    End Sub

    <Fact>
    Public Sub PurgeWritesOutOldConferencesAndDropsOtherOldRecords()
        NewFolder()
        ' Held entries dated 01/03, two days before the input's 01/05.
        Dim codes = "|01/03/2026 09:00:00.000##1001,01/03/2026 09:00:05.000##2002,01/03/2026 09:01:00.000##3003|TWC" & Id("O2") & "|TWC" & Id("O1") & ", callRec|01/03/2026 09:00:00.000|01/03/2026 09:30:00.000|77"
        File.WriteAllText("site_hld.txt", Id("O1") & "," & Id("O2") & codes & vbCrLf & Id("O3") & codes & vbCrLf)
        Parse({legC})
        ' The two-ID entry is written out as a record: 1001 until 3003, code 77, then 2002 and
        ' 3003 with their join times. The single-ID entry O3 is dropped, not written.
        Assert.Equal({"01/03/2026 09:00:00.000|01/03/2026 09:30:00.000,1001,3003*77*2002#01/03/2026 09:00:05.000,3003#01/03/2026 09:01:00.000"}, Lines("records.txt"))
        Assert.Equal({heldC}, Lines("site_hld.txt"))

        ' A done record as young as the last time is kept, and written once at the end.
        NewFolder()
        Dim input As New List(Of String) From {legA, twcAB, legB}
        ' Adds 2000 Nothing elements, which join as empty lines after the three legs.
        input.AddRange(New String(1999) {})
        Parse(input.ToArray())
        Assert.Equal({RecordAB}, Lines("records.txt"))
    End Sub

End Class
