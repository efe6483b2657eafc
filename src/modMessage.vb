' Shows a general message of a caller-chosen type in frmMessage and logs it with the prefix
' "Information". It relies on WriteLog and on modError's shared strings for its fallback box.
Option Strict On
Option Explicit On

Imports System.Reflection

Public Module modMessage

    Public csMsgFilePath As String
    Public csMsgFileName As String = String.Empty
    Public csMsgFileNameOld As String = String.Empty

    Public Function MessageBoxEx(ByVal _oMethod As System.Reflection.MethodBase, _
                                 ByVal _sExtendedText As String, _
                                 Optional ByVal _sInfoText As String = "", _
                                 Optional ByVal _bDialog As Boolean = True, _
                                 Optional ByVal _bLogOnly As Boolean = False, _
                                 Optional ByVal _enType As enErrType = enErrType.enInfo) As Boolean
        Dim bReturn As Boolean = False
        Dim sExtendedText As String = String.Empty
        Dim frm As frmMessage

        Try
            If _bLogOnly = False Then
                ' The Module/Function header is added only when there is extended text, so a plain
                ' message shows just the info text.
                If _sExtendedText <> String.Empty Then
                    sExtendedText = "Module: " & _oMethod.DeclaringType.FullName & _
                                    vbCrLf & vbCrLf & "Function: " & _oMethod.ToString & vbCrLf & vbCrLf
                End If

                ' _enType chooses the kind of window, but the log prefix below stays "Information"
                ' for every type, including enError.
                frm = New frmMessage(_enType, _sInfoText, sExtendedText & _sExtendedText)
                ' As in ErrorAction, a dialog is disposed after closing and a modeless window is
                ' left undisposed.
                If _bDialog = True Then
                    frm.ShowDialog()
                    frm.Dispose()
                Else
                    frm.Show()
                End If
            End If
            ' This runs even when _bLogOnly is True, and unlike ErrorAction nothing goes to the
            ' debug delegate.
            WriteLog(_sInfoText, _sExtendedText, _oMethod.ToString, _oMethod.DeclaringType.FullName, "Information")
            bReturn = True

        Catch ex As Exception
            ' False is returned only when an exception reaches this point, for example from a null
            ' _oMethod.
            MessageBox.Show(csErrMsg02, csErrMsg01, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        Return bReturn
    End Function
End Module
