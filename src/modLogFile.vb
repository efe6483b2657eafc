' Appends one semicolon-separated line per call to a log file and rotates that file by size.
' WriteLog fills in the default name and folder when they are empty, writes the line, then calls
' LogFileSizeControl. That routine moves the file to the ".old" name once it is over the limit,
' replacing any earlier one. Callers can set the shared path fields before the first write to
' redirect the log.
Imports System.IO
Imports System.Text
Imports System.Reflection


Module modLogFile

    ''' <summary>
    ''' Starts as Nothing, but in Visual Basic comparing Nothing with String.Empty gives True, so
    ''' WriteLog still applies the startup-folder default.
    ''' </summary>
    Public csFilePath As String
    Public csFileName As String = String.Empty
    Public csFileNameOld As String = String.Empty

    Public Sub WriteLog(ByVal _sInfoText As String, _
                        ByVal _sExtendedText As String, _
                        ByVal _sFunction As String, _
                        ByVal _sModule As String, _
                        ByVal _sPrefix As String)
        Try
            Dim sSB As New StringBuilder

            If csFileName = String.Empty Then
                ' Names come from the executable, so App.exe gives App.log and App.old.
                csFileName = Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".log"
            End If
            If csFileNameOld = String.Empty Then
                csFileNameOld = Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".old"
            End If
            If csFilePath = String.Empty Then
                csFilePath = Application.StartupPath
            End If

            Dim sDataFileName As String = Path.Combine(csFilePath, csFileName)

            ' One clock read for the whole stamp. Milliseconds are padded to three digits, e.g. 7 becomes
            ' "007".
            sSB.Append(Date.Now.ToString("yyyy.MM.dd HH:mm:ss:fff"))
            ' A line reads stamp; prefix; module function; info; extended, followed by a newline.
            sSB.Append("; " & _sPrefix & "; ")
            sSB.Append(_sModule)
            sSB.Append(" ")
            sSB.Append(_sFunction)
            sSB.Append("; ")
            sSB.Append(_sInfoText)
            sSB.Append("; ")
            sSB.Append(_sExtendedText & vbNewLine)
            ' AppendAllText creates the file if it is absent and closes it after each call.
            File.AppendAllText(sDataFileName, sSB.ToString)

            ' The size check runs after each write, so the file can pass the limit by one line
            ' before it is moved.
            LogFileSizeControl()

        Catch ex As Exception
            MessageBox.Show(csErrMsg02, csErrMsg01, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub LogFileSizeControl()
        Try

            Dim sDataFileName As String = Path.Combine(csFilePath, csFileName)
            Dim sOldDataFileName As String = Path.Combine(csFilePath, csFileNameOld)

            Dim logfileInfo As New FileInfo(sDataFileName)
            ' The limit is 1000 * 1024 = 1,024,000 bytes, so a file of 1,024,001 bytes is moved
            ' and one of exactly 1,024,000 stays.
            If logfileInfo.Length > 1000 * 1024 Then
                ' The old copy is deleted first because File.Move throws when the target exists,
                ' and File.Delete does nothing when the file is absent.
                File.Delete(sOldDataFileName)
                File.Move(sDataFileName, sOldDataFileName)
            End If

        Catch ex As Exception
            ' A failure here shows the fixed box, but the caller's line has already been written.
            MessageBox.Show(csErrMsg02, csErrMsg01, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Module
