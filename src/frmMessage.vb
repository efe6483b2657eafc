' A message dialog with two modes. The first two constructors build a message with an optional
' expandable details box, and the four-argument one also shows a checkbox. The three-argument
' constructor builds a yes/no question. cbType records the mode. Both click handlers read it to
' decide whether the details button toggles the long text or answers the question, and which
' DialogResult is returned. SetIcon turns a type of 1 to 5 into a system icon and a caption from
' csLangString02.
Option Explicit On
Imports System.Drawing

Public Class frmMessage

#Region "   DEFINITIONS"

  'MESSAGES
  Public csLangString02() As String = {"Information", "Error", "Warning", "Critical Error", "Question"}
  Public csLangString03 As String = "OK"
  Public csLangString04 As String = "No"
  Public csLangString05 As String = "Details"
  Public csLangString06 As String = "Ready"
  Public csLangString14 As String = "Yes"
  Public csLangString19 As String = "Hide"


#End Region

#Region "   Menu Form Properties"

  ''' <summary>
  ''' True in message mode and False in question mode. It is set by the constructors and read by
  ''' both click handlers.
  ''' </summary>
  Dim cbType As Boolean

#End Region

#Region "   SUBROUTINES"
  '****************************************************************
  '* Procedure : Create
  '****************************************************************
  '***************************************************************
  'DESCRIPTION: new
  '***************************************************************
  Public Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String)
    InitializeComponent()

    Try
      cbType = True
      cRtbMsg.Text = _sShortMessage
      cBtnDetails.Text = csLangString05
      cBtnOK.Text = csLangString03
      ' With no long text the Details button is hidden, so the box holding the long text can never
      ' be expanded.
      If _sLongMessage = String.Empty Then
        cBtnDetails.Visible = False
      Else
        cRtbLong.Text = _sLongMessage
      End If
      SetIcon(_nType)

    Catch ex As Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", String.Empty, False, True)

    End Try
  End Sub

  Public Sub New(ByVal _nType As Integer, ByVal _sShortMessage As String, ByVal _sLongMessage As String, ByVal _sDoNotShowMessage As String)
    InitializeComponent()

    Try
      ' A visible checkbox changes what the OK button returns: Yes if it is checked and No
      ' otherwise, instead of OK.
      cChbDontShow.Visible = True
      cChbDontShow.Text = _sDoNotShowMessage
      cbType = True
      cRtbMsg.Text = _sShortMessage
      cBtnDetails.Text = csLangString05
      cBtnOK.Text = csLangString03
      If _sLongMessage = String.Empty Then
        cBtnDetails.Visible = False
      Else
        cRtbLong.Text = _sLongMessage
      End If
      SetIcon(_nType)

    Catch ex As Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", String.Empty, False, True)

    End Try
  End Sub

  Public Sub New(ByVal _nType As Integer, ByVal _sQuestion As String)
    InitializeComponent()
    Try
      cbType = False
      cRtbMsg.Text = _sQuestion
      ' In question mode the details button becomes the Yes answer and the OK button the No
      ' answer. The long text box is left unfilled.
      cBtnDetails.Text = csLangString14
      cBtnOK.Text = csLangString04
      SetIcon(_nType)

    Catch ex As Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", String.Empty, False, True)

    End Try
  End Sub


  '****************************************************************
  '* Procedure : SetIcon
  '****************************************************************
  '***************************************************************
  'DESCRIPTION:Set Icon
  'PARAMETERS: _nType -> Type of message
  '***************************************************************
  Private Sub SetIcon(ByVal _nType As Integer)
    Try
      ' Types 2 and 4 share the error icon and differ only in caption. A value outside 1 to 5
      ' leaves the icon and caption unchanged.
      Select Case _nType
        Case 1
          Me.cLabImage.Image = SystemIcons.Information.ToBitmap
          Me.Text = csLangString02(0)
        Case 2
          Me.cLabImage.Image = SystemIcons.Error.ToBitmap
          Me.Text = csLangString02(1)

        Case 3
          Me.cLabImage.Image = SystemIcons.Warning.ToBitmap
          Me.Text = csLangString02(2)
        Case 4
          Me.cLabImage.Image = SystemIcons.Error.ToBitmap
          Me.Text = csLangString02(3)

        Case 5
          Me.cLabImage.Image = SystemIcons.Question.ToBitmap
          Me.Text = csLangString02(4)

      End Select

    Catch ex As Exception
      Call ErrorAction(System.Reflection.MethodBase.GetCurrentMethod, "EXTENDED TEXT", "SHORT INFO", String.Empty, False, True)

    End Try

  End Sub

#End Region
#Region "   FORM SUBROUTINES"
  '****************************************************************
  '* Procedure : Event Click
  '****************************************************************
  '***************************************************************
  'DESCRIPTION: On click details button
  '***************************************************************
  Private Sub cBtnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnDetails.Click

    If cbType Then
      ' A height above 200 means the details are showing. For example, from 151 the first click
      ' grows the form to 270 and shows the long text, and the next click shrinks it back to 151
      ' and hides it.
      If Me.Height > 200 Then
        Me.Height = 151
        Me.cRtbLong.Visible = False
        Me.cBtnDetails.Text = csLangString05

      Else
        Me.Height = 270
        Me.cRtbLong.Visible = True
        Me.cBtnDetails.Text = csLangString19

      End If
    Else
      ' In question mode this button is labelled Yes, so choosing it closes the form with OK.
      Me.DialogResult = Windows.Forms.DialogResult.OK
      Me.Close()
    End If

  End Sub

  '****************************************************************
  '* Procedure : Event Click
  '****************************************************************
  '***************************************************************
  'DESCRIPTION: On click ok
  '***************************************************************
  Private Sub cBtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cBtnOK.Click

    ' The checkbox is checked first, so on the four-argument form OK returns Yes or No whatever
    ' the mode.
    If cChbDontShow.Visible Then
      If cChbDontShow.Checked Then
        Me.DialogResult = Windows.Forms.DialogResult.Yes
      Else
        Me.DialogResult = Windows.Forms.DialogResult.No
      End If
    Else
      ' Without the checkbox, message mode returns OK. Question mode, where this button reads No,
      ' returns Cancel.
      If cbType Then
        Me.DialogResult = Windows.Forms.DialogResult.OK
      Else
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
      End If
    End If
    Me.Close()

  End Sub
#End Region
End Class
