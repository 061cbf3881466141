' Stand-in for the maker's report library "IoTIoP.Publish" and its server, which can't be had
' here: reports go to a local file instead of being sent; only the members the programs call.
Imports System.Security.Cryptography

Namespace Global.IoTIoP.Publish

    Public Class GeneralFunctions
        Public Shared Function New_dtIotIoP() As DataTable
            Dim dt As New DataTable("IotIoP")
            For Each sName As String In {"DataTypeId", "DeviceId", "DeviceVer", "s1", "s2", "s3", "s4", "s5", "s6", "s7", "s8", "s9", "d1"}
                dt.Columns.Add(sName)
            Next
            Return dt
        End Function

        ''' <summary>Appends each row, column by column, to IoTIoP.txt beside the log file.</summary>
        Public Shared Sub StartPublish(dt As DataTable)
            Dim sb As New Text.StringBuilder
            For Each row As DataRow In dt.Rows
                For Each col As DataColumn In dt.Columns
                    sb.Append(col.ColumnName & "=" & row(col).ToString & vbTab)
                Next
                sb.AppendLine()
            Next
            IO.File.AppendAllText(IO.Path.Combine(IO.Path.GetDirectoryName(Base.clsLogToFile.LogFile), "IoTIoP.txt"), sb.ToString)
        End Sub
    End Class

    ''' <summary>Hardware fingerprint from what /proc and /sys offer.</summary>
    Public NotInheritable Class fp
        Public Shared UseCpuID, UseUUID, UseBiosID, UseDiskID, UseBaseID, UseVideoID, UseMacID As Boolean
        Public Shared ReturnLength As Integer = 16
        Public Shared m_CpuID, m_BiosID, m_DiskID As String

        Public Shared ReadOnly Property Value As String
            Get
                Dim cpuinfo() As String = ReadFile("/proc/cpuinfo").Split(ChrW(10))
                m_CpuID = String.Join(" ", cpuinfo.Where(Function(s) s.StartsWith("vendor_id") OrElse s.StartsWith("model name")).Take(2))
                m_BiosID = ReadFile("/sys/class/dmi/id/bios_vendor") & ReadFile("/sys/class/dmi/id/bios_version") & ReadFile("/sys/class/dmi/id/bios_date")
                m_DiskID = String.Join(" ", IO.Directory.GetDirectories("/sys/block").Select(Function(d) ReadFile(d & "/device/serial") & ReadFile(d & "/serial")).Where(Function(s) s <> ""))
                Dim sSource As String = ""
                If UseCpuID Then sSource &= m_CpuID
                If UseUUID Then sSource &= ReadFile("/sys/class/dmi/id/product_uuid") & ReadFile("/etc/machine-id")
                If UseBiosID Then sSource &= m_BiosID
                If UseDiskID Then sSource &= m_DiskID
                If UseBaseID Then sSource &= ReadFile("/sys/class/dmi/id/board_vendor") & ReadFile("/sys/class/dmi/id/board_name") & ReadFile("/sys/class/dmi/id/board_serial")
                If UseVideoID Then sSource &= String.Join(" ", IO.Directory.GetDirectories("/sys/class/drm").Select(Function(d) ReadFile(d & "/device/vendor") & ReadFile(d & "/device/device")))
                If UseMacID Then sSource &= String.Join(" ", Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces().Select(Function(n) n.GetPhysicalAddress().ToString))
                Dim sHash As String = BitConverter.ToString(MD5.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(sSource))).Replace("-", "")
                Return sHash.Substring(0, Math.Min(ReturnLength, sHash.Length))
            End Get
        End Property

        Private Shared Function ReadFile(sPath As String) As String
            Try
                Return IO.File.ReadAllText(sPath).Trim
            Catch ex As Exception
                Return ""
            End Try
        End Function
    End Class

    ''' <summary>Symmetric encryption to Base64; there is no decryption.</summary>
    Public Class SymmCrypto
        Public Enum SymmProvEnum
            DES
        End Enum

        Private ReadOnly m_eProvider As SymmProvEnum

        Public Sub New(eProvider As SymmProvEnum)
            m_eProvider = eProvider
        End Sub

        Public Function e(sText As String, sKey As String) As String
            Using alg As SymmetricAlgorithm = SymmetricAlgorithm.Create(m_eProvider.ToString)
                Dim abKey() As Byte = SHA256.Create().ComputeHash(Text.Encoding.UTF8.GetBytes(sKey))
                alg.Key = abKey.Take(alg.KeySize \ 8).ToArray
                alg.IV = abKey.Skip(abKey.Length - alg.BlockSize \ 8).ToArray
                Dim abText() As Byte = Text.Encoding.UTF8.GetBytes(sText)
                Return Convert.ToBase64String(alg.CreateEncryptor().TransformFinalBlock(abText, 0, abText.Length))
            End Using
        End Function
    End Class

End Namespace
