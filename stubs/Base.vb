' Stand-in for the maker's shared library "Base", which can't be had here: only the members that
' the two programs call, written from their callers.
Imports System.Drawing.Drawing2D

Namespace Global.Base

    Public Class clsUtil
        Public Shared Function GetUserName() As String
            Return Environment.UserName
        End Function

        Public Shared Function GetMachineName() As String
            Return Environment.MachineName
        End Function

        Public Shared Function Date_yyyy_MM_dd_HH_m_ss(dDate As Date) As String
            Return dDate.ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        ''' <summary>Waits, letting the open windows handle their messages meanwhile.</summary>
        Public Shared Sub ResponsiveSleep(iMilliseconds As Integer)
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do While sw.ElapsedMilliseconds < iMilliseconds
                If Application.OpenForms.Count > 0 Then Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
        End Sub
    End Class

    Public Class clsLogToFile
        Public Enum Title
            SQLite
            ProgramStart
            ProgramEnd
            [Error]
        End Enum

        ''' <summary>The one log file, in the user's local application data.</summary>
        Public Shared ReadOnly Property LogFile As String
            Get
                Dim sFolder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "BriteVio")
                IO.Directory.CreateDirectory(sFolder)
                Return IO.Path.Combine(sFolder, "Log.txt")
            End Get
        End Property

        Public Shared Sub WriteToErrorLog(eTitle As Title, sText As String, sDetails As String)
            IO.File.AppendAllText(LogFile, clsUtil.Date_yyyy_MM_dd_HH_m_ss(Now) & vbTab & eTitle.ToString & vbTab & sText & vbTab & sDetails & Environment.NewLine)
        End Sub
    End Class

    Public Class clsError
        ''' <summary>Logs the error; False tells the caller to go on.</summary>
        Public Shared Function FormatErrorText(ex As Exception, sText As String) As Boolean
            clsLogToFile.WriteToErrorLog(clsLogToFile.Title.Error, ex.Message & " " & sText, ex.StackTrace)
            Return False
        End Function
    End Class

    ''' <summary>Keeps a form's bounds, window state and the Text of its TextBoxes between runs.</summary>
    Public Class clsMainFormSettings
        Public Sub LoadFormSettings(frm As Form)
            Dim sApp As String = frm.GetType.Assembly.GetName.Name
            Dim sBounds As String = GetSetting(sApp, frm.Name, "Bounds", "")
            If sBounds <> "" Then
                Dim a() As String = sBounds.Split(","c)
                frm.Bounds = New Rectangle(CInt(a(0)), CInt(a(1)), CInt(a(2)), CInt(a(3)))
                frm.WindowState = CType(CInt(GetSetting(sApp, frm.Name, "WindowState", "0")), FormWindowState)
            End If
            For Each txt As TextBox In TextBoxes(frm)
                txt.Text = GetSetting(sApp, frm.Name, txt.Name, txt.Text)
            Next
        End Sub

        Public Sub SaveFormSettings(frm As Form)
            Dim sApp As String = frm.GetType.Assembly.GetName.Name
            Dim r As Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
            SaveSetting(sApp, frm.Name, "Bounds", String.Join(",", r.X, r.Y, r.Width, r.Height))
            SaveSetting(sApp, frm.Name, "WindowState", CInt(frm.WindowState).ToString)
            For Each txt As TextBox In TextBoxes(frm)
                SaveSetting(sApp, frm.Name, txt.Name, txt.Text)
            Next
        End Sub

        Private Shared Iterator Function TextBoxes(ctl As Control) As IEnumerable(Of TextBox)
            For Each child As Control In ctl.Controls
                If TypeOf child Is TextBox Then Yield DirectCast(child, TextBox)
                For Each txt As TextBox In TextBoxes(child)
                    Yield txt
                Next
            Next
        End Function
    End Class

    Public Class clsGradients
        ''' <summary>Paints the control's background as a vertical gradient from one colour to the other.</summary>
        Public Shared Sub PaintControl(ctl As Control, cFrom As Color, cTo As Color)
            AddHandler ctl.Paint, Sub(sender As Object, e As PaintEventArgs)
                                      If ctl.ClientRectangle.Width > 0 AndAlso ctl.ClientRectangle.Height > 0 Then
                                          Using br As New LinearGradientBrush(ctl.ClientRectangle, cFrom, cTo, LinearGradientMode.Vertical)
                                              e.Graphics.FillRectangle(br, ctl.ClientRectangle)
                                          End Using
                                      End If
                                  End Sub
            AddHandler ctl.Resize, Sub() ctl.Invalidate()
        End Sub
    End Class

    ''' <summary>Shows the program's name and version, then closes itself.</summary>
    Public Class frmSplashScreen
        Inherits Form
        Public Sub New()
            Dim name As Reflection.AssemblyName = Reflection.Assembly.GetEntryAssembly().GetName()
            FormBorderStyle = FormBorderStyle.None
            StartPosition = FormStartPosition.CenterScreen
            ShowInTaskbar = False
            Size = New Size(360, 120)
            Controls.Add(New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Font = New Font(Font.FontFamily, 14),
                         .Text = name.Name & vbNewLine & "Ver." & name.Version.Major & "." & name.Version.Minor})
        End Sub

        Protected Overrides Sub OnLoad(e As EventArgs)
            MyBase.OnLoad(e)
            Threading.Tasks.Task.Delay(2000).ContinueWith(Sub() BeginInvoke(New Action(AddressOf Dispose)))
        End Sub
    End Class

    ''' <summary>A button that opens the log file.</summary>
    Public Class LogButton
        Inherits Button
        Public Sub New()
            Text = "Log"
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            Process.Start(clsLogToFile.LogFile)
        End Sub
    End Class

    ''' <summary>A button that opens the help page given to Check; no version lookup.</summary>
    Public Class HelpAndVersion
        Inherits Button
        Private m_sUrl As String

        Public Sub New()
            Text = "Help"
        End Sub

        Public Sub Check(sUrl As String)
            m_sUrl = sUrl
        End Sub

        Protected Overrides Sub OnClick(e As EventArgs)
            MyBase.OnClick(e)
            Process.Start(m_sUrl)
        End Sub
    End Class

End Namespace
