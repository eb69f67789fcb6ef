' Dialog that collects a map scale, four layout distances and a parallel/vertical direction for a
' Kanavos drawing, and returns them both as typed public fields and as one delimited string for
' the caller to store. The constructor fills the text boxes from that string, then applies saved
' window settings. OK runs the numeric check first, then the positivity check, and only then fills
' the fields and the string and closes. Cancel closes without touching them. Closing by either
' button saves the form's UI settings.
Imports Sydevex.Framework
Imports Sydevex
Imports Sydevex.WinForm

Public Class dlgKanavosParameters
    Public MapScale As Double
    Public TextBorderDistance As Double
    Public TextHeight As Double
    Public CrossSize As Double
    Public CrossDistance As Double
    Public Direction As TwKanavos.KanavosDirection

    Private Const Delimeter As String = ";"
    Private Const Parallel As String = "parallel"
    Private Const Vertical As String = "vertical"

    ''' <summary>
    ''' Stays empty unless OK passes validation, so callers should read it only after a DialogResult
    ''' of OK.
    ''' </summary>
    Public UserNewSettingValues As String = String.Empty

    ''' <summary>
    ''' textBoxes and labels are parallel arrays in the same field order, so index i of labels names
    ''' the field whose text box failed in CheckNumericValues.
    ''' </summary>
    Dim textBoxes As TextBox()
    Dim labels As Label()

    Public Sub New(ByVal userSettingValues As String)
        InitializeComponent()
        InitializeValues(userSettingValues)
        Try
            ' Load current user setting values.
            SettingManager.UIManager.SetUserSettings(Me, My.Settings.UIfrmKanavosParameters)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub InitializeValues(ByVal userSettingValues As String)
        textBoxes = {txbScale, txbTextBorderDistance, _
                     txbTextHeight, txbCrossSize, txbCrossDistance}

        labels = {lblScale, lblTextBorderDistance, _
                  lblTextHeight, lblCrossSize, lblCrossDistance}

        ' The expected string holds five numbers in text box order followed by the direction word,
        ' for example "1000;2;1.5;5;50;parallel", where parts 0 to 4 fill the boxes and part 5
        ' selects the radio button.
        If Not String.IsNullOrEmpty(userSettingValues) Then
            Dim values As String() = userSettingValues.Split(Delimeter.ToCharArray())
            For index = 0 To textBoxes.Length - 1
                textBoxes(index).Text = If(String.IsNullOrEmpty(values(index)) OrElse values(index).Equals("0"), "0", values(index))
            Next
            rdbParallel.Checked = values(textBoxes.Length).Equals(Parallel)
            ' A direction word that matches neither constant leaves both buttons unchecked, and
            ' btnOK then treats that state as vertical.
            rdbVertical.Checked = values(textBoxes.Length).Equals(Vertical)
        Else
            For index = 0 To textBoxes.Length - 1
                textBoxes(index).Text = "0"
            Next
            ' With no saved string every box shows "0" and Parallel is preselected.
            rdbParallel.Checked = True
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        If CheckNumericValues() AndAlso CheckLegitValues() Then
            'Initialize return values
            MapScale = Convert.ToDouble(txbScale.Text)
            TextBorderDistance = Convert.ToDouble(txbTextBorderDistance.Text)
            TextHeight = Convert.ToDouble(txbTextHeight.Text)
            CrossSize = Convert.ToDouble(txbCrossSize.Text)
            CrossDistance = Convert.ToDouble(txbCrossDistance.Text)
            Dim txtDirection As String = String.Empty
            If rdbParallel.Checked Then
                Direction = TwKanavos.KanavosDirection.ParallelToBoundary
                txtDirection = Parallel
            Else
                Direction = TwKanavos.KanavosDirection.VerticallyToBoundary
                txtDirection = Vertical
            End If
            ' Stores the raw box texts rather than the converted doubles, in the same order
            ' InitializeValues reads them back.
            UserNewSettingValues = String.Join(Delimeter, txbScale.Text, txbTextBorderDistance.Text, txbTextHeight.Text, txbCrossSize.Text, _
                                               txbCrossDistance.Text, txtDirection)

            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Stops at the first non-numeric box in array order and shows a message naming that field's
    ''' label.
    ''' </summary>
    Private Function CheckNumericValues() As Boolean
        For index = 0 To textBoxes.Length - 1
            If Not IsNumeric(textBoxes(index).Text) Then
                Dim message As String = "Μη αριθμητική τιμή: {0}"
                MsgBox(String.Format(message, labels(index).Text))
                Return False
            End If
        Next
        Return True
    End Function

    Private Function CheckLegitValues() As Boolean
        Dim message As String = "Μη έγκυρη τιμή: {0}"
        ' Only scale, cross distance and text height must be greater than zero, checked in that
        ' order, so zero remains allowed for border distance and cross size.
        If String.IsNullOrEmpty(txbScale.Text) Or Convert.ToDouble(txbScale.Text) <= 0 Then
            MsgBox(String.Format(message, lblScale.Text))
            Return False
        ElseIf String.IsNullOrEmpty(txbCrossDistance.Text) Or Convert.ToDouble(txbCrossDistance.Text) <= 0 Then
            MsgBox(String.Format(message, lblCrossDistance.Text))
            Return False
        ElseIf String.IsNullOrEmpty(txbTextHeight.Text) Or Convert.ToDouble(txbTextHeight.Text) <= 0 Then
            MsgBox(String.Format(message, lblTextHeight.Text))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Runs on OK, on Cancel and on any other close, and skips saving when the settings text is
    ''' empty. Any error is swallowed so closing cannot fail.
    ''' </summary>
    Private Sub dlgKanavosParameters_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try

            ' Save current user setting values.
            Dim userSettings As String = SettingManager.UIManager.GetUserSettings(Me)

            If Not String.IsNullOrEmpty(userSettings) Then
                My.Settings.UIfrmKanavosParameters = userSettings
                My.Settings.Save()
            End If

        Catch
        End Try
    End Sub
End Class
