''' <summary>
''' Starts the backup window unless another copy is already running, and holds shared configuration
''' paths and exception-formatting helpers. ControlMainProcess shuts this process down when no
''' process named "Primo" is running.
''' </summary>
Module Module1
    Public myParGenConfig As String = System.IO.Directory.GetParent(Application.StartupPath).ToString()
    Private sAttributi As String = ""
    Public myParLocConfig As String = System.IO.Directory.GetParent(Application.StartupPath).ToString()
    ''' <summary>
    ''' Module fields are initialized in order, so myParGenConfig is set before this line runs.
    ''' Example: startup folder C:\A\B\bin gives myParGenConfig C:\A\B and pathDbStampe C:\A\DB.
    ''' </summary>
    Public pathDbStampe As String = System.IO.Directory.GetParent(myParGenConfig).ToString() & "\DB"
    Public IsFirstStart As Boolean = True

    Sub Main()
        'Controllo se Il programma è gia attivo -
        If System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
            ' The count includes this process itself, so more than one means another copy is
            ' already running.
            Application.Exit()
            Exit Sub
        End If


        Application.EnableVisualStyles()
        Application.Run(New FrmBackup)
        IsFirstStart = True
    End Sub

    Public Sub ControlMainProcess()
        Try

            ' The process name is given without ".exe". When no such process is found, the loop
            ' matches the current process by Id and closes it. Any exception is ignored.
            If System.Diagnostics.Process.GetProcessesByName("Primo").Length = 0 Then '"Primo.exe"
                For Each c As System.Diagnostics.Process In System.Diagnostics.Process.GetProcesses
                    If c.Id = System.Diagnostics.Process.GetCurrentProcess.Id Then
                        c.CloseMainWindow()
                        c.Close()
                        Application.Exit()
                    End If
                Next
            End If

        Catch ex As Exception

        End Try
    End Sub

    Public Function PrintCurrentLine(ByVal ex As Exception) As Integer
        Dim st As New System.Diagnostics.StackTrace(ex, True)
        ' Returns the line of the last frame in the trace, or 0 when no symbol information is
        ' available.
        Return st.GetFrame(st.FrameCount - 1).GetFileLineNumber
    End Function

    Public Function GetExceptionInfo(ByVal ex As Exception) As String
        Dim e As String = ""
        Dim hr As Integer = System.Runtime.InteropServices.Marshal.GetHRForException(ex)
        e &= ex.GetType().ToString() & "(0x" & hr.ToString("X8") & "): " & ex.Message & Environment.NewLine & _
                ex.StackTrace & Environment.NewLine
        Dim frames() As System.Diagnostics.StackFrame
        Dim frame As System.Diagnostics.StackFrame
        Dim st As New System.Diagnostics.StackTrace(ex, True)
        frames = st.GetFrames()
        For Each frame In frames
            If (frame.GetFileLineNumber > 0) Then
                e &= "Line:" & frame.GetFileLineNumber & " Filename: " & System.IO.Path.GetFileName(frame.GetFileName()) & Environment.NewLine
            End If
        Next
        Return e
    End Function

End Module
