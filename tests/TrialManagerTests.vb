Imports DWG_Indexer.TrialManager

Public Class TrialManagerTests
    ''' <summary>The settings' app name, made the way TrialManager makes it for the running program.</summary>
    Private ReadOnly AppKey As String

    ''' <summary>
    ''' Builds the key the way the program does, then drops that whole settings section so each test
    ''' starts with no stored trial state. DeleteSetting throws ArgumentException when the section
    ''' does not exist yet, which is ignored here.
    ''' </summary>
    Public Sub New()
        Dim name As Reflection.AssemblyName = Reflection.Assembly.GetEntryAssembly().GetName()
        AppKey = SymmCrypto.e(name.Name & name.Version.Major.ToString, EncryptionKey)
        Try
            DeleteSetting(AppKey)
        Catch ex As ArgumentException
        End Try
    End Sub

    Private Sub FirstRunDaysAgo(iDays As Integer)
        ' Stores the first-run date under "position"/"02" in yyyy-MM-dd form. Ten days ago gives
        ' 30 - 10 = 20 days left below; forty days ago gives 0, not -10.
        SaveSetting(AppKey, "position", "02", Today.AddDays(-iDays).ToString("yyyy-MM-dd"))
    End Sub

    <Fact>
    Public Sub DaysLeftCountFromTheFirstRunAndNeverGoBelowZero()
        Assert.Equal(30L, preatirziu())
        ' Cind returns today's date right after the first preatirziu call, so that first call
        ' records the first run.
        Assert.Equal(Today.ToString("yyyy-MM-dd"), Cind())
        FirstRunDaysAgo(10)
        Assert.Equal(20L, preatirziu())
        FirstRunDaysAgo(40)
        Assert.Equal(0L, preatirziu())
    End Sub

    <Fact>
    Public Sub CheckTrialExpiryGivesTenDaysWhenNoneIsLeftOnlyOnce()
        ' With 0 days left, CheckTrialExpiry grants 10 days. After the date is pushed back again,
        ' a second call leaves 0, so the grant happens only once.
        FirstRunDaysAgo(40)
        preatirziu()
        CheckTrialExpiry()
        Assert.Equal(10L, preatirziu())
        FirstRunDaysAgo(40)
        preatirziu()
        CheckTrialExpiry()
        Assert.Equal(0L, preatirziu())
    End Sub

    <Fact>
    Public Sub CheckTrialExpiryAddsTenDaysOnlyWhenFewerThanTenAreLeft()
        ' Twenty days ago leaves 10, which is not fewer than ten, so nothing is added. Twenty-five
        ' days ago leaves 5, and adding 10 gives 15.
        FirstRunDaysAgo(20)
        preatirziu()
        CheckTrialExpiry()
        Assert.Equal(10L, preatirziu())
        FirstRunDaysAgo(25)
        preatirziu()
        CheckTrialExpiry()
        Assert.Equal(15L, preatirziu())
    End Sub

    <Fact>
    Public Sub UsesAreCounted()
        InregClickuri()
        InregClickuri()
        Assert.Equal(2, CiteClickuri())
    End Sub

    <Fact>
    Public Sub TheStartReportIsPublished()
        SendAppStartPing()
        ' The report is the last line of IoTIoP.txt in the log file's folder, as tab-separated
        ' key=value fields.
        Dim sReport As String = IO.File.ReadAllLines(IO.Path.Combine(IO.Path.GetDirectoryName(Base.clsLogToFile.LogFile), "IoTIoP.txt")).Last
        Assert.StartsWith("DataTypeId=AppStart" & vbTab, sReport)
        Assert.Contains(vbTab & "s9=" & SymmCrypto.e(HardwareId, EncryptionKey) & vbTab, sReport)
    End Sub

    <Fact>
    Public Sub UnregisteredWithoutACodeOrWithAWrongOne()
        Assert.False(ein())
        ' Any text stored as the code under "position"/"01" must still leave the program
        ' unregistered.
        SaveSetting(AppKey, "position", "01", "not a code")
        Assert.False(ein())
    End Sub
End Class
