' Tracks a 30-day trial period and sends a one-row application-start record to
' IoTIoP.Publish.GeneralFunctions.StartPublish. Trial state lives in GetSetting/SaveSetting
' entries under section "position". The application name for those entries is built by passing the
' assembly name plus the major version through SymmCrypto.e. "02" holds the trial start date as
' yyyy-MM-dd, "03" marks that CheckTrialExpiry has already adjusted it, "L" is a counter, and ein
' compares "01". SendAppStartPing fills HardwareId and calls preatirziu, which sets lZileramase;
' ein and CheckTrialExpiry read those module fields, so they depend on that call having run first.
Imports Microsoft.VisualBasic.ApplicationServices
Imports Growl
Imports IoTIoP.Publish
Imports System.Net

Module TrialManager
    ''' <summary>
    ''' Days left in the trial, 0 to 30, written by preatirziu and read by CheckTrialExpiry; it
    ''' stays 0 until preatirziu has run.
    ''' </summary>
    Public lZileramase As Long
    Public CryptoSaltPrefix As String = "<CRYPTO_SALT_PREFIX>"
    Public EncryptionKey As String = "<ENCRYPTION_KEY>"
    Public PendingValue As String = ""
    ''' <summary>
    ''' Filled from fp.Value in SendAppStartPing; ein builds its expected value from it, so ein
    ''' gives a meaningful answer only after SendAppStartPing has run.
    ''' </summary>
    Public HardwareId As String = ""
    Public SymmCrypto As New SymmCrypto(SymmCrypto.SymmProvEnum.DES)

    Public Function SendAppStartPing() As Boolean
        ' These flags and ReturnLength decide what fp.Value returns, so changing any of them
        ' changes HardwareId and therefore the value ein expects under "01".
        fp.UseCpuID = True
        fp.UseUUID = True
        fp.UseBiosID = True
        fp.UseDiskID = True
        fp.UseBaseID = False
        fp.UseVideoID = False
        fp.UseMacID = False
        fp.ReturnLength = 16
        HardwareId = fp.Value

        Dim dt_iotIop As DataTable = IoTIoP.Publish.GeneralFunctions.New_dtIotIoP().Copy
        dt_iotIop.Rows.Add()
        dt_iotIop.Rows(0)("DataTypeId") = "AppStart"
        dt_iotIop.Rows(0)("DeviceId") = My.Application.Info.AssemblyName
        dt_iotIop.Rows(0)("DeviceVer") = My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString
        dt_iotIop.Rows(0)("s1") = Base.clsUtil.GetUserName()
        dt_iotIop.Rows(0)("s2") = Base.clsUtil.GetMachineName()
        dt_iotIop.Rows(0)("s3") = fp.m_CpuID
        dt_iotIop.Rows(0)("s4") = fp.m_BiosID
        dt_iotIop.Rows(0)("s5") = fp.m_DiskID
        Get_IPAddress(dt_iotIop)
        dt_iotIop.Rows(0)("s8") = TimeZoneInfo.Local.DisplayName

        ' Passing the table makes preatirziu also write the trial start date into column d1, and
        ' the call sets lZileramase as a side effect.
        preatirziu(dt_iotIop)
        dt_iotIop.Rows(0)("s9") = SymmCrypto.e(HardwareId, EncryptionKey)

        IoTIoP.Publish.GeneralFunctions.StartPublish(dt_iotIop)

        Return True
    End Function

    ''' <summary>
    ''' Writes the first host address into s6 and the second into s7; with only one address s7 is
    ''' left unset, and any further addresses are ignored.
    ''' </summary>
    Public Sub Get_IPAddress(ByRef dtIotIoP As DataTable)
        Dim Host As IPHostEntry
        Dim HostName As String
        Dim ipaddr As IPAddress()

        HostName = System.Net.Dns.GetHostName()
        Host = Dns.GetHostEntry(HostName)
        ipaddr = Host.AddressList
        For i As Integer = 0 To ipaddr.Length - 1
            If i = 0 Then
                dtIotIoP.Rows(0)("s6") = ipaddr(i).ToString
            ElseIf i = 1 Then
                dtIotIoP.Rows(0)("s7") = ipaddr(i).ToString
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads the start date from "02", creating it as today on first run, and returns 30 minus the
    ''' days elapsed, clamped at 0. Example: started 12 days ago gives 30 - 12 = 18; started 45 days
    ''' ago gives -15, which is stored as 0. The result is also kept in lZileramase.
    ''' </summary>
    Public Function preatirziu(Optional ByRef dtIotIoP As DataTable = Nothing) As Long
        Dim compi As Date
        Dim dataacest As Date
        Dim t As String
        t = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", "")
        If t = "" Then
            compi = Date.Now.Date
            SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", compi.ToString("yyyy-MM-dd"))
        Else
            ' Only the first 10 characters are parsed, matching the yyyy-MM-dd text written above;
            ' an unparsable value goes to clsError.FormatErrorText, and End then terminates the
            ' process.
            Try
                compi = Date.ParseExact(Mid(t, 1, 10), "yyyy-MM-dd", Nothing)
            Catch ex As Exception
                Base.clsError.FormatErrorText(ex, "")
                End
            End Try

        End If
        If Not dtIotIoP Is Nothing Then
            dtIotIoP.Columns.Add("DateInstallation")
            dtIotIoP.Rows(0)("d1") = compi
        End If

        dataacest = Date.Now.Date
        lZileramase = 30 - DateDiff(DateInterval.Day, compi, dataacest) 'Days
        If lZileramase < 0 Then lZileramase = 0
        Return lZileramase
    End Function

    ''' <summary>
    ''' The registration check: True only when the code saved under "01" equals this machine's
    ''' HardwareId encrypted with the salt prefix. Nothing in the project writes that code.
    ''' </summary>
    Public Function ein() As Boolean
        Return GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "01", "") = SymmCrypto.e(CryptoSaltPrefix & HardwareId, EncryptionKey)
    End Function

    Public Function CiteClickuri() As Integer
        Dim t As Integer
        t = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "L", "0")
        CiteClickuri = t
    End Function

    Public Function Cind() As String
        Dim t As String
        t = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", "")
        Cind = Mid(t, 1, 10)
    End Function

    Public Sub InregClickuri()
        Dim t As Integer
        t = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "L", "0")
        SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "L", (t + 1).ToString)
    End Sub

    ''' <summary>
    ''' Adjusts at most once: nothing changes once "03" is set, and both adjusting branches set it.
    ''' It reads lZileramase, so preatirziu must run first.
    ''' </summary>
    Public Sub CheckTrialExpiry()
        Dim reper As Date
        Dim contor As String
        Dim t As String
        contor = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "03", "")
        If (contor = "") Then
            t = GetSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", "")
            If t = "" Then
                reper = Today
                SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", reper.ToString("yyyy-MM-dd"))
            Else
                ' Expired: the start date is moved to 20 days before today, so the next preatirziu
                ' call yields 30 - 20 = 10 days left.
                If lZileramase <= 0 Then
                    reper = Today.AddDays(-20)
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "03", "1")
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", reper.ToString("yyyy-MM-dd"))
                    Exit Sub
                ElseIf lZileramase < 10 Then
                    reper = CDate(t).AddDays(10)
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "03", "1")
                    SaveSetting(SymmCrypto.e(My.Application.Info.AssemblyName & My.Application.Info.Version.Major.ToString, EncryptionKey), "position", "02", reper.ToString("yyyy-MM-dd"))
                End If

            End If
        End If

    End Sub

End Module
