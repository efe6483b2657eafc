' Reports errors to the user, the log file and an optional debug sink. ErrorAction can show a
' frmMessage error window headed by the calling method's declaring type and signature, then always
' passes the texts to WriteLog with the prefix "Error". When debug mode is on and a handler is
' set, it also sends a short line tagged "E" to that handler.
Option Strict On
Option Explicit On

Public Module modError
    Public csErrMsg01 As String = "Cant Save log file"
    Public csErrMsg02 As String = "Critical Error"

    Public gbIsInDebugMode As Boolean = False
    ''' <summary>
    ''' Stays Nothing until host code assigns a handler, and ErrorAction calls it only when this is
    ''' set and gbIsInDebugMode is True.
    ''' </summary>
    Public goDebugLog As dDebugLog

    Delegate Sub dDebugLog(ByVal _sTxt As String, ByVal _sType As String)

#Region "Constants"

    Public Enum enErrType
        enInfo = 1
        enError = 2

        enWarning = 3
        enCritical = 4
        enQuestion = 5
        enLogOnly = 6
    End Enum

    Public Const Modal As Boolean = True
    Public Const LogOnly As Boolean = True

#End Region

    Public Function ErrorAction(ByVal _oMethod As System.Reflection.MethodBase, _
                                ByVal _sExtendedText As String, _
                                Optional ByVal _sInfoText1 As String = "", _
                                Optional ByVal _sInfoText2 As String = "", _
                                Optional ByVal _bModal As Boolean = Modal, _
                                Optional ByVal _bLogOnly As Boolean = False) As Boolean
        Dim bReturn As Boolean = False
        Dim sExtendedText As String = String.Empty
        Dim frm As frmMessage

        Try
            If _bLogOnly = False Then
                sExtendedText = "Module: " & _oMethod.DeclaringType.FullName & _
                                vbCrLf & vbCrLf & "Function: " & _oMethod.ToString & vbCrLf & vbCrLf

                ' IIf puts a line break between the two info texts only when the second is
                ' non-empty, so "A","" gives "A" and "A","B" gives "A", CRLF, "B"; CStr is needed
                ' because IIf returns Object under Option Strict.
                frm = New frmMessage(enErrType.enError, CStr(IIf(_sInfoText2 <> "", _sInfoText1 & vbCrLf & _sInfoText2, _sInfoText1)), sExtendedText & _sExtendedText)
                ' A modal window is disposed as soon as it closes, while a modeless one is not
                ' disposed here and logging continues while it is open.
                If _bModal = True Then
                    frm.ShowDialog()
                    frm.Dispose()
                Else
                    frm.Show()
                End If
            End If


            ' Logging also runs when nothing is shown, without the Module/Function header because
            ' those go in their own fields; WriteLog catches its own failures, so a failed write
            ' still returns True.
            WriteLog(_sInfoText1 & " " & _sInfoText2, _sExtendedText, _oMethod.ToString, _oMethod.DeclaringType.FullName, "Error")
            If gbIsInDebugMode = True AndAlso Not goDebugLog Is Nothing Then
                goDebugLog(_oMethod.ToString & ": " & _sInfoText1 & " " & _sInfoText2, "E")
            End If
            bReturn = True

        Catch ex As Exception
            ' Any exception, for example from a null _oMethod, ends in this fixed box and a False
            ' result.
            MessageBox.Show(csErrMsg02, csErrMsg01, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return bReturn
    End Function

    
End Module
