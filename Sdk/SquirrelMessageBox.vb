''' <summary>
''' Modal dialog that shows a caption and a message with Yes/No, OK/Cancel or a single OK button,
''' and returns the DialogResult of the button that was pressed. The same two buttons serve every
''' layout, and the first one is hidden when only OK is shown. The constructor sets up the first
''' message, and ToDisplayWithOverrideText lets one instance be reused with new text and buttons.
''' </summary>
Public Class SquirrelMessageBox
    Public Sub New(Caption As String, Text As String, Buttons As SquirrelMessageBoxButtons)
        InitializeComponent()

        ' The system message-box font makes the dialog match standard Windows message boxes.
        Me.Font = System.Drawing.SystemFonts.MessageBoxFont
        ' Set visible first, because only the OK case hides it.
        ButtonOKYES.Visible = True
        Me.Text = Caption
        TextBoxMessage.Text = Text
        Select Case Buttons
            Case SquirrelMessageBoxButtons.YESNO
                ' The ampersand makes the next letter the keyboard access key, such as Alt+Y.
                ButtonOKYES.Text = "&Yes"
                ButtonCANCELNO.Text = "&No"
                ButtonOKYES.DialogResult = Windows.Forms.DialogResult.Yes
                ButtonCANCELNO.DialogResult = Windows.Forms.DialogResult.No
            Case SquirrelMessageBoxButtons.OKCANCEL
                ButtonOKYES.Text = "&OK"
                ButtonCANCELNO.Text = "&Cancel"
                ButtonOKYES.DialogResult = Windows.Forms.DialogResult.OK
                ButtonCANCELNO.DialogResult = Windows.Forms.DialogResult.Cancel
            Case SquirrelMessageBoxButtons.OK
                ButtonOKYES.Visible = False
                ' With a single button, the Cancel-side button is the one left, so pressing OK
                ' returns DialogResult.Cancel and callers should not test for OK here.
                ButtonCANCELNO.Text = "&OK"
                ButtonCANCELNO.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select
    End Sub
    Public Function ToDisplay() As DialogResult
        ' ShowDialog blocks until a button with a DialogResult is pressed or the form is closed.
        Return ShowDialog()
    End Function
    Public Function ToDisplayWithOverrideText(Caption As String, Text As String, Buttons As SquirrelMessageBoxButtons) As DialogResult
        Me.Text = Caption
        TextBoxMessage.Text = Text
        ' Shown again here because an earlier OK layout on this same instance may have hidden it.
        ButtonOKYES.Visible = True
        Select Case Buttons
            Case SquirrelMessageBoxButtons.YESNO
                ButtonOKYES.Text = "&Yes"
                ButtonCANCELNO.Text = "&No"
                ButtonOKYES.DialogResult = Windows.Forms.DialogResult.Yes
                ButtonCANCELNO.DialogResult = Windows.Forms.DialogResult.No
            Case SquirrelMessageBoxButtons.OKCANCEL
                ButtonOKYES.Text = "&OK"
                ButtonCANCELNO.Text = "&Cancel"
                ButtonOKYES.DialogResult = Windows.Forms.DialogResult.OK
                ButtonCANCELNO.DialogResult = Windows.Forms.DialogResult.Cancel
            Case SquirrelMessageBoxButtons.OK
                ButtonOKYES.Visible = False
                ButtonCANCELNO.Text = "&OK"
                ButtonCANCELNO.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select
        Return ShowDialog()
    End Function
End Class
