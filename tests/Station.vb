''' <summary>
''' What the tests share: the station form in this process, the station program as its own
''' process under Mono, driven with xdotool, and the stand-in tag on the first virtual reader.
''' </summary>
Module Station
    Public Const Reader As String = "Virtual PCD 00 00"
    ' The build's folder, which holds the program and the stand-in tag.
    Public ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function Open() As MiFareCardProg
        Dim form As New MiFareCardProg()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
        Application.DoEvents()
    End Sub

    Public Sub Menu(form As Form, text As String)
        form.MainMenuStrip.Items.Cast(Of ToolStripItem)().First(Function(item) item.Text = text).PerformClick()
    End Sub

    Public Sub ShowAdvancedTab(form As Form)
        Find(Of TabControl)(form, "TabControl1").SelectedIndex = 1
        Application.DoEvents()
    End Sub

    Public Function Log(form As Form) As String()
        Return Find(Of RichTextBox)(form, "mMsg").Lines.Where(Function(line) line <> "").ToArray()
    End Function

    Public Function ColorOf(form As Form, text As String) As Color
        Dim box = Find(Of RichTextBox)(form, "mMsg")
        Dim start = box.Find(text)
        Assert.True(start >= 0, "not in the log: " & text)
        box.Select(start, text.Length)
        Return box.SelectionColor
    End Function

    ' Pages 00 to 1F as Read Block shows them, through a form of this process.
    Public Function ReadTag() As String
        Using form = Open()
            Menu(form, "Debug mode")
            ShowAdvancedTab(form)
            Click(form, "bConnect")
            Click(form, "bBinRead")
            Return String.Concat(Log(form).Where(Function(line) line.StartsWith(">")).Select(Function(line) line.Substring(1, 48)))
        End Using
    End Function

    ' The four bytes of a page in a ReadTag dump, as "C3 B2 A1 20".
    Public Function Page(dump As String, number As Integer) As String
        Return dump.Substring(number * 12, 11)
    End Function

    ' Where a control's centre, or a tab's, lies from the window's corner, read off a form of this
    ' process with that tab shown.
    Public Function Offset(name As String, Optional tab As Integer = 0) As Point
        Using form = Open()
            Dim tabs = Find(Of TabControl)(form, "TabControl1")
            tabs.SelectedIndex = tab
            Application.DoEvents()
            Dim control As Control = Find(Of Control)(form, name)
            Dim area = If(control Is tabs, tabs.GetTabRect(tab), control.ClientRectangle)
            Dim centre = control.PointToScreen(New Point(area.X + area.Width \ 2, area.Y + area.Height \ 2))
            Return New Point(centre.X - form.Left, centre.Y - form.Top)
        End Using
    End Function

    ' Starts the program as the station runs it and waits for its window.
    Public Function Launch() As Process
        Dim station = Run("mono", """" & Path.Combine(AppDir, "MiFareCardProgramming.exe") & """")
        Xdo("search --sync --onlyvisible --name ""^NFC Programming$""")
        Thread.Sleep(1000)
        Return station
    End Function

    Public Sub ClickAt(where As Point)
        Dim window = Xdo("search --onlyvisible --name ""^NFC Programming$""").Trim()
        Xdo("mousemove --window " & window & " " & where.X & " " & where.Y & " click 1")
        Thread.Sleep(500)
    End Sub

    Public Function ExitCode(station As Process) As Integer
        If Not station.WaitForExit(30000) Then
            station.Kill()
            station.WaitForExit()
        End If
        Return station.ExitCode
    End Function

    ' Reading its output waits for xdotool to end, so timeout bounds a search that never finds.
    Public Function Xdo(arguments As String) As String
        Using xdotool = Process.Start(New ProcessStartInfo("timeout", "30 xdotool " & arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Return xdotool.StandardOutput.ReadToEnd()
        End Using
    End Function

    ' Its output is read and dropped: left on the test host's own output, it can end the program.
    Public Function Run(program As String, Optional arguments As String = "") As Process
        Dim started = Process.Start(New ProcessStartInfo(program, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        started.BeginOutputReadLine()
        started.BeginErrorReadLine()
        Return started
    End Function

    ' True when pcscd answers and a card is on the first reader.
    Public Function CardPresent() As Boolean
        Dim context, card, protocol As Long
        If SCardEstablishContext(SCARD_SCOPE_USER, 0, 0, context) <> SCARD_S_SUCCESS Then Return False
        Dim present = SCardConnect(context, Reader, SCARD_SHARE_SHARED, SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, card, protocol) = SCARD_S_SUCCESS
        If present Then SCardDisconnect(card, 0)
        SCardReleaseContext(context)
        Return present
    End Function

    Public Sub WaitUntil(condition As Func(Of Boolean))
        Dim deadline = Date.Now.AddSeconds(20)
        While Not condition() AndAlso Date.Now < deadline
            Thread.Sleep(200)
        End While
        Assert.True(condition(), "timed out")
    End Sub

    Public Sub StopPcscd()
        Run("pkill", "-x pcscd").WaitForExit()
        WaitUntil(Function() Process.GetProcessesByName("pcscd").Length = 0)
    End Sub

    Public Sub StartPcscd()
        Run("pcscd").WaitForExit()
        WaitUntil(Function()
                      Dim context As Long
                      Return SCardEstablishContext(SCARD_SCOPE_USER, 0, 0, context) = SCARD_S_SUCCESS AndAlso SCardReleaseContext(context) = SCARD_S_SUCCESS
                  End Function)
    End Sub
End Module

''' <summary>The stand-in tag on the first reader while this object lives.</summary>
Public Class Tag
    Implements IDisposable
    ReadOnly standIn As Process

    Public Sub New(Optional arguments As String = "")
        standIn = Run("mono", ("""" & Path.Combine(AppDir, "TagStandIn.exe") & """ " & arguments).Trim())
        WaitUntil(AddressOf CardPresent)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not standIn.HasExited Then standIn.Kill()
        standIn.WaitForExit()
        WaitUntil(Function() Not CardPresent())
    End Sub
End Class
