' Shows a custom message dialog whose layout, buttons and returned value depend on OpenType, which
' the caller sets before showing the form. The Shown handler picks one of six layouts; mode 0
' reads its message, button set, description and default button from "~"-separated fields in the
' form's Tag. Buttons and hot keys all run the parameterless cmdButtonN_Click routines, which
' store the answer in GLOBAL_iMsgBoxResult and set mCloseAllowed before calling Close. FormClosing
' cancels any close that did not go through that flag. Paint draws the title and a one-pixel
' outline, and the caption label paints its own header text.
Imports mdlStandard
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms.Form
Imports System.Windows.Forms.ControlPaint
Imports System.Drawing.Text
Imports System.Drawing.Imaging

Public Class frmMessageBox

#Region "Private Variables"
    ''' <summary>
    ''' Button set for mode 0, cast from Tag field 4 in SetControlsProperties; KeyDown uses it to
    ''' decide which letters act as hot keys.
    ''' </summary>
    Private etMessageBoxType As MessageBoxType
    ''' <summary>
    ''' Layout and result mode: 0 generic box driven by Tag, 1 print error, 2 download, 3 install, 4
    ''' database disconnection, 5 product already entered. Any other value gets no layout step in
    ''' Shown and no branch in the click routines.
    ''' </summary>
    Public OpenType As Integer = 0
    ''' <summary>
    ''' Colour and width are shared by Paint for the outline and by Resize, which insets the title
    ''' area by the border width.
    ''' </summary>
    Private borderColor As Color = Color.FromArgb(166, 166, 166)
    Private borderWidth As Integer = 1
    ''' <summary>
    ''' Both rectangles are rebuilt in frmMessageBox_Resize and only read by Paint.
    ''' </summary>
    Private clientRect As Rectangle
    Private titleRect As Rectangle
    ''' <summary>
    ''' Fonts used only by lblCaption_Paint: the larger one for the name and version, the smaller
    ''' one for the registered mark.
    ''' </summary>
    Private topFont As Font = New System.Drawing.Font("Arial", 10, FontStyle.Regular)
    Private detailFont As Font = New System.Drawing.Font("Arial", 8, FontStyle.Regular)
    ''' <summary>
    ''' Gate read by FormClosing: a close is cancelled unless this was set first, so the dialog ends
    ''' only through the click routines or Escape in mode 0.
    ''' </summary>
    Private mCloseAllowed As Boolean = False
#End Region

    ''' <summary>
    ''' Resize is wired by hand and then called once directly, so clientRect and titleRect hold real
    ''' sizes before the first Paint; without the direct call they would stay empty until the form
    ''' is first resized.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.Resize, AddressOf frmMessageBox_Resize
        frmMessageBox_Resize(Me, EventArgs.Empty)
    End Sub

#Region "Form Events"

    ''' <summary>
    ''' The result is already in GLOBAL_iMsgBoxResult by the time this fires, so nothing is done
    ''' here.
    ''' </summary>
    Private Sub frmMessageBox_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ''' <summary>
    ''' Keeps the outline and the title area that Paint draws in step with the form's size.
    ''' </summary>
    Private Sub frmMessageBox_Resize(sender As Object, e As System.EventArgs)
        ' Example: with borderWidth 1 and a 400 by 150 client area, titleRect starts at (5, 5) and
        ' is 390 wide, one line of the form font plus 4 pixels high.
        clientRect = New Rectangle(0, 0, ClientSize.Width, ClientSize.Height)
        titleRect = New Rectangle(borderWidth + 4, borderWidth + 4, ClientSize.Width - 2 * (borderWidth + 4), Font.Height + 4)
        ' Forces a repaint so the outline and title are drawn at the new size rather than left at
        ' the old edges.
        Invalidate()
    End Sub

    ''' <summary>
    ''' Draws the form's Text inside titleRect, then the outline over the whole client area with the
    ''' same colour, width and solid style on all four sides.
    ''' </summary>
    Private Sub frmMessageBox_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using b As Brush = New SolidBrush(Me.ForeColor)
            e.Graphics.DrawString(Me.Text, Me.Font, b, titleRect)
        End Using
        DrawBorder(e.Graphics, clientRect, borderColor, borderWidth, ButtonBorderStyle.Solid, borderColor, borderWidth, ButtonBorderStyle.Solid, borderColor, borderWidth, ButtonBorderStyle.Solid, borderColor, borderWidth, ButtonBorderStyle.Solid)
    End Sub

    ''' <summary>
    ''' Layout runs here rather than in Load because the form is visible by now, so the Focus calls
    ''' in the layout routines take effect.
    ''' </summary>
    Private Sub frmMessageBox_Shown(sender As Object, e As System.EventArgs) Handles Me.Shown

        If OpenType = 0 Then
            'Set the MessageBox with inputs
            SetControlsProperties()
        ElseIf OpenType = 1 Then
            ' Only the print-error mode forces the dialog above other windows.
            TopMost = True
            CreateErrorMessage()
            Focus()
        ElseIf OpenType = 2 Then
            CreateDownloadMessage()
            Focus()
        ElseIf OpenType = 3 Then
            CreateInstallMessage()
            Focus()
        ElseIf OpenType = 4 Then
            CreateDisconnectionMessage()
            Focus()
        ElseIf OpenType = 5 Then
            CreateProductChildItemAddMessage()
            Focus()

        End If

        ' Replaces any caller-set Text after the layout step; Paint draws this string inside
        ' titleRect.
        Text = "FusionERP8"

    End Sub

    ''' <summary>
    ''' Hot keys call the same slot routines as the buttons, so a key gives exactly the result the
    ''' matching button would give in the current mode.
    ''' </summary>
    Private Sub frmMessageBox_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            'Handle Hot Keys
            Select Case etMessageBoxType
                'MessageBox Type: Abort Retry Ignore
                Case MessageBoxType.fusAbortRetryIgnore
                    ' KeyValue is the key code without Shift, so upper and lower case letters both
                    ' match.
                    Select Case e.KeyValue
                        Case Keys.A
                            cmdButton1_Click()
                        Case Keys.R
                            cmdButton2_Click()
                        Case Keys.I
                            cmdButton3_Click()
                    End Select
                Case MessageBoxType.fusConfigureLocate
                    Select Case e.KeyValue
                        Case Keys.O
                            cmdButton1_Click()
                        Case Keys.L
                            cmdButton2_Click()
                    End Select
                Case MessageBoxType.fusExitOnly
                    Select Case e.KeyValue
                        Case Keys.X
                            cmdButton1_Click()
                    End Select
                Case MessageBoxType.fusOKCancel
                    Select Case e.KeyValue
                        Case Keys.O
                            cmdButton1_Click()
                        Case Keys.C
                            ' Ctrl is excluded so Ctrl+C reaches the copy branch below instead of
                            ' pressing Cancel.
                            If Not e.Control Then cmdButton2_Click()
                    End Select
                Case MessageBoxType.fusOkExit
                    Select Case e.KeyValue
                        Case Keys.O
                            cmdButton1_Click()
                        Case Keys.X
                            cmdButton2_Click()
                    End Select
                Case MessageBoxType.fusOKOnly
                    Select Case e.KeyValue
                        Case Keys.O
                            cmdButton1_Click()
                    End Select
                Case MessageBoxType.fusShutdownExitCancel
                    Select Case e.KeyValue
                        Case Keys.S
                            cmdButton1_Click()
                        Case Keys.X
                            cmdButton2_Click()
                        Case Keys.C
                            If Not e.Control Then cmdButton3_Click()
                    End Select
                Case MessageBoxType.fusYesNo
                    Select Case e.KeyValue
                        Case Keys.Y
                            cmdButton1_Click()
                        Case Keys.N
                            cmdButton2_Click()
                    End Select
                Case MessageBoxType.fusRetryCancel
                    Select Case e.KeyValue
                        Case Keys.R
                            cmdButton1_Click()
                        Case Keys.C
                            If Not e.Control Then cmdButton2_Click()
                    End Select
                Case MessageBoxType.fusRetryIgnoreAdd
                    Select Case e.KeyValue
                        Case Keys.R
                            cmdButton1_Click()
                        Case Keys.I
                            cmdButton2_Click()
                        Case Keys.A
                            cmdButton3_Click()
                    End Select


            End Select

            'Handle Escape Key
            If e.KeyValue = Keys.Escape Then
                'Check for Open Type and disable the escape key for others
                If OpenType = 0 Then
                    ' Escape closes only the generic box, with the fixed result 1000; the other
                    ' modes ignore it, and FormClosing keeps them open.
                    GLOBAL_iMsgBoxResult = 1000
                    mCloseAllowed = True
                    Me.Close()
                End If
            ElseIf e.KeyValue = Keys.C And e.Control Then
                ' Ctrl+C puts the caption (or a fixed application name when the caption is empty),
                ' build and revision, the message, and the description kept in lblMessage.Tag on
                ' the clipboard as plain text.
                Clipboard.SetText("Source: " & IIf(lblCaption.Text = "", "SyveRio® FusionERP 8", lblCaption.Text) & vbNewLine & _
                                  "Build: " & My.Application.Info.Version.Build & "." & My.Application.Info.Version.Revision & _
                                      vbNewLine & "-------------------------" & vbNewLine & _
                                  "Message: " & lblMessage.Text & _
                                      vbNewLine & "Description: " & lblMessage.Tag.ToString, TextDataFormat.Text)
            End If
        Catch ex As Exception
            'Ignore the error if it occurs. - It may if a user types fast to cause an error on the box.
        End Try
    End Sub

    Private Sub frmMessageBox_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The caption label's own Paint fills it with a brush whose two end colours are both
        ' transparent, so this background colour stays visible behind the header text.
        lblCaption.BackColor = Color.FromArgb(255, 204, 143)
    End Sub

#End Region

#Region "User defined Functions"
    ''' <summary>
    ''' Print-error layout with Now, 1 Min and 5 Min buttons. The buttons close with
    ''' GLOBAL_iMsgBoxResult set to the minutes chosen: 0, 1 or 5.
    ''' </summary>
    Private Sub CreateErrorMessage()
        ' The caption spans the form width less one pixel on each side, just inside the one-pixel
        ' outline, and the picture sits 10 pixels below it.
        lblCaption.Top = 1
        lblCaption.Width = Me.Width - 2
        lblCaption.Left = 1
        picDisplay.Top = lblCaption.Top + lblCaption.Height + 10
        lblMessage.Left = 135


        ' All four buttons are hidden first and only the ones this layout uses are shown again, so
        ' a button left visible in the designer never appears.
        cmdButton1.Visible = False
        cmdButton2.Visible = False
        cmdButton3.Visible = False
        cmdButton4.Visible = False

        ''Assign values into the 
        Dim sTag As String
        ' Tag field 1 is added after "Unable to Print with " (an empty field gives plain "Unable
        ' to Print") and field 2 follows the pending-jobs text. Example: Tag "X~3" gives "Unable
        ' to Print with X", then "Total job pending :3". An empty Tag leaves lblMessage as it was.
        sTag = Me.Tag.ToString
        If sTag <> "" Then
            lblMessage.Text = (IIf(FindCodeAtPosition(sTag, "~", 1) = "", ChangeLanguageText("Unable to Print"), ChangeLanguageText("Unable to Print with ") & FindCodeAtPosition(sTag, "~", 1))).ToString & vbNewLine &
                ChangeLanguageText("Total job pending :") & FindCodeAtPosition(sTag, "~", 2) & vbNewLine & vbNewLine & ChangeLanguageText("Please check Error Log for Details")

        End If

        picDisplay.Width = 45
        picDisplay.Height = 45

        'Set the Buttons
        cmdButton1.Left = CInt(Me.Width / 2 / 3)
        cmdButton2.Left = cmdButton1.Left + cmdButton1.Width + 30
        cmdButton3.Left = cmdButton2.Left + cmdButton2.Width + 30

        cmdButton1.Text = ChangeLanguageText("Now") '"Now"
        cmdButton2.Text = ChangeLanguageText("1 Min")
        cmdButton3.Text = ChangeLanguageText("5 Min")
        cmdButton1.Visible = True
        cmdButton2.Visible = True
        cmdButton3.Visible = True
        ' Focusing Now makes Enter choose the immediate retry.
        cmdButton1.Focus()

    End Sub

    ''' <summary>
    ''' Product-already-entered layout for mode 5. Add Qty, Add Row and Cancel close with 12, 11 and
    ''' 8 in the click routines.
    ''' </summary>
    Private Sub CreateProductChildItemAddMessage()

        lblCaption.Top = 1
        lblCaption.Width = Me.Width - 2
        lblCaption.Left = 1
        picDisplay.Top = lblCaption.Top + lblCaption.Height + 10
        lblMessage.Left = 135

        cmdButton1.Visible = False
        cmdButton2.Visible = False
        cmdButton3.Visible = False
        cmdButton4.Visible = False

        ''Assign values into the 
        Dim sTag As String
        ' Tag is only checked for being non-empty; its content is not shown, and an empty Tag
        ' leaves lblMessage unchanged.
        sTag = Me.Tag.ToString
        If sTag <> "" Then
            lblMessage.Text = ChangeLanguageText("This product is already entered")

        End If

        picDisplay.Width = 45
        picDisplay.Height = 45

        'Set the Buttons
        cmdButton1.Left = CInt(Me.Width / 2 / 3)
        cmdButton2.Left = cmdButton1.Left + cmdButton1.Width + 30
        cmdButton3.Left = cmdButton2.Left + cmdButton2.Width + 30

        cmdButton1.Text = ChangeLanguageText("Add Qty")
        cmdButton2.Text = ChangeLanguageText("Add Row")
        cmdButton3.Text = ChangeLanguageText("Cancel")
        cmdButton1.Visible = True
        cmdButton2.Visible = True
        cmdButton3.Visible = True
        cmdButton1.Focus()

    End Sub

    ''' <summary>
    ''' Two-button download prompt for mode 2: Download Now closes with 1, Download Later with 0.
    ''' </summary>
    Private Sub CreateDownloadMessage()


        lblCaption.Top = 1
        lblCaption.Width = Me.Width - 2
        lblCaption.Left = 1
        ' The message label sits further left than in the other layouts, and the picture's Top is
        ' not moved. lblMessage.Text is not set here, so it keeps whatever it already holds.
        lblMessage.Left = 105

        cmdButton1.Visible = False
        cmdButton2.Visible = False
        cmdButton3.Visible = False
        cmdButton4.Visible = False

        'Assign values into the 
        Dim sTag As String
        sTag = Me.Tag.ToString


        picDisplay.Width = 45
        picDisplay.Height = 45

        'Set the Buttons
        cmdButton1.Left = CInt(Me.Width / 8 * 1)
        cmdButton2.Left = CInt(Me.Width / 8 * 5)
        cmdButton1.Width = CInt(Me.Width / 8 * 2)
        cmdButton2.Width = CInt(Me.Width / 8 * 2)

        cmdButton1.Text = ChangeLanguageText("Download Now")
        cmdButton2.Text = ChangeLanguageText("Download Later")
        cmdButton1.Visible = True
        cmdButton2.Visible = True
        cmdButton1.Focus()

    End Sub


    ''' <summary>
    ''' Two-button install prompt for mode 3: Now closes with 1 and Later with 0. The message text
    ''' is left as it was.
    ''' </summary>
    Private Sub CreateInstallMessage()

        lblCaption.Top = 1
        lblCaption.Width = Me.Width - 2
        lblCaption.Left = 1
        picDisplay.Top = lblCaption.Top + lblCaption.Height + 10
        lblMessage.Left = 135

        cmdButton1.Visible = False
        cmdButton2.Visible = False
        cmdButton3.Visible = False
        cmdButton4.Visible = False

        'Assign values into the 
        Dim sTag As String
        sTag = Me.Tag.ToString


        picDisplay.Width = 45
        picDisplay.Height = 45

        'Set the Buttons
        cmdButton1.Left = CInt(Me.Width / 8 * 1)
        cmdButton2.Left = CInt(Me.Width / 8 * 5)
        cmdButton1.Width = CInt(Me.Width / 8 * 2)
        cmdButton2.Width = CInt(Me.Width / 8 * 2)

        cmdButton1.Text = ChangeLanguageText("Now") '"Now"
        cmdButton2.Text = ChangeLanguageText("Later")
        cmdButton1.Visible = True
        cmdButton2.Visible = True
        cmdButton1.Focus()

    End Sub

    ''' <summary>
    ''' Disconnection prompt for mode 4 with a fixed message. Retry and Exit close with fusRetry and
    ''' fusExit.
    ''' </summary>
    Private Sub CreateDisconnectionMessage()

        lblCaption.Top = 1
        lblCaption.Width = Me.Width - 2
        lblCaption.Left = 1
        picDisplay.Top = lblCaption.Top + lblCaption.Height + 10
        lblMessage.Left = 135

        cmdButton1.Visible = False
        cmdButton2.Visible = False
        cmdButton3.Visible = False
        cmdButton4.Visible = False

        'Assign values into the 
        Dim sTag As String
        sTag = Me.Tag.ToString

        lblMessage.Text = ChangeLanguageText("Unable to Connect with Database Server at this moment")


        picDisplay.Width = 45
        picDisplay.Height = 45

        'Set the Buttons
        cmdButton1.Left = CInt(Me.Width / 8 * 1)
        cmdButton2.Left = CInt(Me.Width / 8 * 5)
        cmdButton1.Width = CInt(Me.Width / 8 * 2)
        cmdButton2.Width = CInt(Me.Width / 8 * 2)

        cmdButton1.Text = ChangeLanguageText("Retry") '"Retry"
        cmdButton2.Text = ChangeLanguageText("Exit") '"Exit"

        cmdButton1.Visible = True
        cmdButton2.Visible = True
        cmdButton1.Focus()


    End Sub

    ''' <summary>
    ''' Builds the generic box for mode 0 from Tag: field 2 message type, field 3 message text,
    ''' field 4 button set, field 5 description, and field 13 the default button slot.
    ''' </summary>
    Private Sub SetControlsProperties()

        lblCaption.Top = 1
        lblCaption.Width = Me.Width - 2
        lblCaption.Left = 1
        ' Only the generic box gets this grey background; the other modes keep the designer
        ' colour.
        Me.BackColor = Color.FromArgb(225, 225, 225)
        picDisplay.Top = lblCaption.Top + lblCaption.Height + 10
        lblMessage.Left = 135

        cmdButton1.Visible = False
        cmdButton2.Visible = False
        cmdButton3.Visible = False
        cmdButton4.Visible = False

        'Assign values into the 
        Dim sTag As String
        sTag = Me.Tag.ToString

        'Initialize variables
        Dim sMsgType, sMsgDetail As String
        Dim eMsgButton As Integer

        'Set Object Variables
        sMsgType = FindCodeAtPosition(sTag, "~", 2)
        lblMessage.Text = FindCodeAtPosition(sTag, "~", 3)
        ' Val gives 0 for empty or non-numeric text, and CType accepts any integer, so a value
        ' matching no button set falls to Case Else and leaves every button hidden; then only
        ' Escape closes the form.
        eMsgButton = Val(FindCodeAtPosition(sTag, "~", 4))
        ' The description is kept in lblMessage.Tag only for the Ctrl+C copy in KeyDown.
        lblMessage.Tag = FindCodeAtPosition(sTag, "~", 5)
        etMessageBoxType = CType(eMsgButton, MessageBoxType)

        ' Every branch below uses the information image too, whatever field 2 holds.
        picDisplay.Image = My.Resources.information
        picDisplay.Width = 45
        picDisplay.Height = 45

        ' The outer Case lists every handled button set, so any other value reaches Case Else.
        Select Case etMessageBoxType 'Button Selection
            Case MessageBoxType.fusOKOnly, MessageBoxType.fusOKCancel, MessageBoxType.fusYesNo, MessageBoxType.fusOkExit, _
            MessageBoxType.fusConfigureLocate, MessageBoxType.fusAbortRetryIgnore, MessageBoxType.fusExitOnly, _
            MessageBoxType.fusShutdownExitCancel, MessageBoxType.fusRetryCancel, MessageBoxType.fusRetryIgnoreAdd

                Select Case etMessageBoxType
                    Case MessageBoxType.fusOKOnly
                        'set the OK Button
                        cmdButton1.Left = CInt(Me.Width / 2.4)

                        cmdButton1.Text = ChangeLanguageText("&OK")
                        ' Each button's Tag holds the fusMessageBoxResult value that its click
                        ' routine returns in mode 0.
                        cmdButton1.Tag = fusMessageBoxResult.fusOK

                        cmdButton1.Visible = True
                        cmdButton1.Focus()

                        If Trim(sMsgType) = "" Then
                            picDisplay.Image = My.Resources.information
                        End If

                    Case MessageBoxType.fusExitOnly
                        'set the Exit Button
                        cmdButton1.Left = CInt(Me.Width / 2.4)

                        cmdButton1.Text = ChangeLanguageText("E&xit")
                        cmdButton1.Tag = fusMessageBoxResult.fusExit
                        cmdButton1.Visible = True
                        cmdButton1.Focus()

                    Case MessageBoxType.fusYesNo
                        'set the Yes Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 2.5)
                        cmdButton2.Left = CInt((cmdButton1.Left + cmdButton1.Width) * 1.7)

                        cmdButton1.Text = ChangeLanguageText("&Yes")
                        cmdButton1.Tag = fusMessageBoxResult.fusYes

                        'set the No Button
                        cmdButton2.Text = ChangeLanguageText("&No")
                        cmdButton2.Tag = fusMessageBoxResult.fusNo

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True
                        cmdButton1.Focus()

                        ' Field 13 picks the default button: 2 focuses No, any other number
                        ' focuses Yes.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus No button when default is No
                            cmdButton2.Focus()
                        Else
                            'Focus Yes on everything else
                            cmdButton1.Focus()
                        End If

                    Case MessageBoxType.fusOkExit
                        'set the OK Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 2.5)
                        cmdButton2.Left = CInt((cmdButton1.Left + cmdButton1.Width) * 1.7)

                        cmdButton1.Text = ChangeLanguageText("&OK")
                        cmdButton1.Tag = fusMessageBoxResult.fusOK

                        'set the Exit Button
                        cmdButton2.Text = ChangeLanguageText("E&xit")
                        cmdButton2.Tag = fusMessageBoxResult.fusExit

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True

                        ' Field 13 equal to 2 makes Exit the focused default; any other number
                        ' focuses OK.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus Exit button when default is Exit
                            cmdButton2.Focus()
                        Else
                            'Focus OK on everything else
                            cmdButton1.Focus()
                        End If


                    Case MessageBoxType.fusAbortRetryIgnore
                        'set the Abort Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 3)
                        cmdButton2.Left = cmdButton1.Left + cmdButton1.Width + 30
                        cmdButton3.Left = cmdButton2.Left + cmdButton2.Width + 30

                        cmdButton1.Text = ChangeLanguageText("&Abort")
                        cmdButton1.Tag = fusMessageBoxResult.fusAbort
                        'set the Retry Button
                        cmdButton2.Text = ChangeLanguageText("&Retry")
                        cmdButton2.Tag = fusMessageBoxResult.fusRetry
                        'set the Ignore Button
                        cmdButton3.Text = ChangeLanguageText("&Ignore")
                        cmdButton3.Tag = fusMessageBoxResult.fusIgnore

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True
                        cmdButton3.Visible = True

                        ' Field 13 selects the focused slot: 3 the third button, 2 the second,
                        ' anything else the first.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 3 Then
                            'Focus Ignore button when default is Ignore
                            cmdButton3.Focus()
                        ElseIf CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus Retry button when default is Retry
                            cmdButton2.Focus()
                        Else
                            'Focus Abort on everything else
                            cmdButton1.Focus()
                        End If

                    Case MessageBoxType.fusRetryIgnoreAdd
                        'set the Retry Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 3)
                        cmdButton2.Left = cmdButton1.Left + cmdButton1.Width + 30
                        cmdButton3.Left = cmdButton2.Left + cmdButton2.Width + 30

                        cmdButton1.Text = ChangeLanguageText("&Retry")
                        cmdButton1.Tag = fusMessageBoxResult.fusRetry

                        'set the Ignore Button
                        cmdButton2.Text = ChangeLanguageText("&Ignore")
                        cmdButton2.Tag = fusMessageBoxResult.fusIgnore

                        'set the Add Button
                        cmdButton3.Text = ChangeLanguageText("&Add")
                        cmdButton3.Tag = fusMessageBoxResult.fusAdd

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True
                        cmdButton3.Visible = True

                        ' Same three-way default rule: 3 focuses Add, 2 Ignore, anything else
                        ' Retry.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 3 Then
                            'Focus Add button when default is Add
                            cmdButton3.Focus()
                        ElseIf CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus Ignore button when default is Ignore
                            cmdButton2.Focus()
                        Else
                            'Focus Retry on everything else
                            cmdButton1.Focus()
                        End If

                    Case MessageBoxType.fusOKCancel
                        'set the OK Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 2.5)
                        cmdButton2.Left = CInt((cmdButton1.Left + cmdButton1.Width) * 1.7)

                        cmdButton1.Text = ChangeLanguageText("&OK")
                        cmdButton1.Tag = fusMessageBoxResult.fusOK

                        'set the Cancel Button
                        cmdButton2.Text = ChangeLanguageText("&Cancel")
                        cmdButton2.Tag = fusMessageBoxResult.fusCancel

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True
                        cmdButton1.Focus()

                        ' Field 13 equal to 2 focuses Cancel; any other number focuses OK.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus Cancel when default is cancel
                            cmdButton2.Focus()
                        Else
                            'Focus OK on everything else
                            cmdButton1.Focus()
                        End If

                        If Trim(sMsgType) = "" Then
                            picDisplay.Image = My.Resources.information
                        End If

                    ' Configure/Locate ignores field 13, so Configure is the default.
                    Case MessageBoxType.fusConfigureLocate
                        'set the Configure Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 2.5)
                        cmdButton2.Left = CInt((cmdButton1.Left + cmdButton1.Width) * 1.7)

                        cmdButton1.Text = ChangeLanguageText("C&onfigure")
                        cmdButton1.Tag = fusMessageBoxResult.fusConfigure

                        'set the Locate Button
                        cmdButton2.Text = ChangeLanguageText("&Locate")
                        cmdButton2.Tag = fusMessageBoxResult.fusLocate

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True
                        cmdButton1.Focus()

                    Case MessageBoxType.fusShutdownExitCancel

                        ' Same three-button spacing as Abort/Retry/Ignore.
                        cmdButton1.Left = CInt(Me.Width / 2 / 3)
                        cmdButton2.Left = cmdButton1.Left + cmdButton1.Width + 30
                        cmdButton3.Left = cmdButton2.Left + cmdButton2.Width + 30

                        cmdButton1.Text = ChangeLanguageText("&Shutdown")
                        cmdButton1.Tag = fusMessageBoxResult.fusShutdown

                        'set the Exit Button
                        cmdButton2.Text = ChangeLanguageText("E&xit")
                        cmdButton2.Tag = fusMessageBoxResult.fusExit

                        'set the Cancel Button
                        cmdButton3.Text = ChangeLanguageText("&Cancel")
                        cmdButton3.Tag = fusMessageBoxResult.fusCancel

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True
                        cmdButton3.Visible = True

                        ' 3 focuses Cancel, 2 Exit, anything else Shutdown.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 3 Then
                            'Focus Cancel button when default is Cancel
                            cmdButton3.Focus()
                        ElseIf CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus Exit button when default is Exit
                            cmdButton2.Focus()
                        Else
                            'Focus Shutdown on everything else
                            cmdButton1.Focus()
                        End If

                    Case MessageBoxType.fusRetryCancel
                        'set the Retry Button
                        cmdButton1.Left = CInt(Me.Width / 2 / 2.5)
                        cmdButton2.Left = CInt((cmdButton1.Left + cmdButton1.Width) * 1.7)

                        cmdButton1.Text = ChangeLanguageText("&Retry")
                        cmdButton1.Tag = fusMessageBoxResult.fusRetry

                        'set the Cancel Button
                        cmdButton2.Text = ChangeLanguageText("&Cancel")
                        cmdButton2.Tag = fusMessageBoxResult.fusCancel

                        cmdButton1.Visible = True
                        cmdButton2.Visible = True

                        ' 2 focuses Cancel; any other number focuses Retry.
                        If CInt(FindCodeAtPosition(sTag, "~", 13)) = 2 Then
                            'Focus Cancel when default is cancel
                            cmdButton2.Focus()
                        Else
                            'Focus Retry on everything else
                            cmdButton1.Focus()
                        End If


                End Select
            ' No buttons are shown for an unlisted button set.
            Case Else
                'Do Nothing
        End Select


    End Sub

#End Region

#Region "MessageBox Buttons Click Events"

    ''' <summary>
    ''' The event handler forwards to the parameterless routine so KeyDown can press the button too.
    ''' </summary>
    Private Sub cmdButton1_Click(sender As System.Object, e As System.EventArgs) Handles cmdButton1.Click
        cmdButton1_Click()
    End Sub

    ''' <summary>
    ''' First-slot result per mode: 0 the button's Tag, 1 zero minutes, 2 and 3 the value 1, 4
    ''' fusRetry, 5 the value 12. Each branch stores the result and sets mCloseAllowed before Close,
    ''' because FormClosing would cancel the close otherwise. Any other mode does nothing.
    ''' </summary>
    Private Sub cmdButton1_Click()

        If OpenType = 0 Then
            GLOBAL_iMsgBoxResult = CInt(cmdButton1.Tag)
            mCloseAllowed = True
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 1 Then
            GLOBAL_iMsgBoxResult = 0
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 2 Then
            GLOBAL_iMsgBoxResult = 1
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 3 Then
            GLOBAL_iMsgBoxResult = 1
            mCloseAllowed = True
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 5 Then
            GLOBAL_iMsgBoxResult = 12
            mCloseAllowed = True
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 4 Then
            GLOBAL_iMsgBoxResult = fusMessageBoxResult.fusRetry
            mCloseAllowed = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the parameterless routine shared with the hot keys.
    ''' </summary>
    Private Sub cmdButton2_Click(sender As System.Object, e As System.EventArgs) Handles cmdButton2.Click
        cmdButton2_Click()
    End Sub

    ''' <summary>
    ''' In mode 4 this is Exit: the disconnection dialog closes with fusExit, where Retry gives
    ''' fusRetry.
    ''' </summary>
    Private Sub cmdButton2_Click()

        ' Second-slot results: mode 0 the Tag, 1 one minute, 2 and 3 zero, 5 the value 11.
        If OpenType = 0 Then
            GLOBAL_iMsgBoxResult = CInt(cmdButton2.Tag)
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 1 Then
            GLOBAL_iMsgBoxResult = 1
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 2 Then
            GLOBAL_iMsgBoxResult = 0
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 3 Then
            GLOBAL_iMsgBoxResult = 0
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 4 Then
            GLOBAL_iMsgBoxResult = fusMessageBoxResult.fusExit
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 5 Then
            GLOBAL_iMsgBoxResult = 11
            mCloseAllowed = True
            mCloseAllowed = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the parameterless routine shared with the hot keys.
    ''' </summary>
    Private Sub cmdButton3_Click(sender As System.Object, e As System.EventArgs) Handles cmdButton3.Click
        cmdButton3_Click()
    End Sub

    ''' <summary>
    ''' Third-slot results: mode 0 the Tag, 1 five minutes, 5 the value 8. Modes 2 to 4 show no
    ''' third button and have no branch here.
    ''' </summary>
    Private Sub cmdButton3_Click()
        If OpenType = 0 Then
            GLOBAL_iMsgBoxResult = CInt(cmdButton3.Tag)
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 1 Then
            GLOBAL_iMsgBoxResult = 5
            mCloseAllowed = True
            Me.Close()
        ElseIf OpenType = 5 Then
            GLOBAL_iMsgBoxResult = 8
            mCloseAllowed = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Forwards to the parameterless routine.
    ''' </summary>
    Private Sub cmdButton4_Click(sender As System.Object, e As System.EventArgs) Handles cmdButton4.Click
        cmdButton4_Click()
    End Sub

    ''' <summary>
    ''' Only mode 0 reads a result from this button's Tag; the other modes have no branch.
    ''' </summary>
    Private Sub cmdButton4_Click()
        If OpenType = 0 Then
            GLOBAL_iMsgBoxResult = CInt(cmdButton4.Tag)
            mCloseAllowed = True
            Me.Close()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Paints the header over the caption label: a fixed product name, a small registered mark,
    ''' then "FusionERP 8." plus the assembly revision.
    ''' </summary>
    Private Sub lblCaption_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles lblCaption.Paint
        Dim grph As Graphics = e.Graphics
        Dim lineargradientBrush As New LinearGradientBrush(New Point(0, 10), New Point(10, 20), Color.Transparent, Color.Transparent)
        grph.FillRectangle(lineargradientBrush, lblCaption.ClientRectangle)
        Using captionBrush As Brush = New SolidBrush(lblCaption.ForeColor)
            ' The x offsets 1, 59 and 72 are fixed pixel positions that suit 10 and 8 point Arial;
            ' changing the fonts or the name text needs these moved as well.
            grph.DrawString("SyveRio", topFont, captionBrush, 1, 6)
            grph.DrawString("®", detailFont, captionBrush, 59, 5)
            grph.DrawString("FusionERP 8." & My.Application.Info.Version.Revision, topFont, captionBrush, 72, 6)
        End Using
        ' The gradient brush is not in a Using block, so it is disposed here by hand after
        ' drawing.
        lineargradientBrush.Dispose()
    End Sub


    ''' <summary>
    ''' Cancels every close that did not first set mCloseAllowed, so the window's close button and
    ''' Alt+F4 leave the dialog open.
    ''' </summary>
    Private Sub frmMessageBox_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Not mCloseAllowed Then
            e.Cancel = True
        End If

    End Sub

End Class
