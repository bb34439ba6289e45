' A TextBox for numbers or free text that checks its input when the user leaves it, and it
' declares the RangeValue enum that NumComboBox also uses. Enter and Click store a baseline text
' and clear the error code. Key handlers filter separators and move focus. On leaving, the text
' goes through ADFormularParser.Obj, and the result may be written back and checked against Min
' and Max. The control then either takes focus back with an error code or raises AfterChanged on a
' change. Escape restores the baseline and raises Cancel.
Imports System.Globalization
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms

Public Class NumEdit
    Inherits TextBox

    Public Delegate Sub AfterChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Delegate Sub CancelEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Shadows Event AfterChanged As AfterChangedEventHandler
    Public Shadows Event Cancel As CancelEventHandler
    '
    ' swichtet einen Delay vor einem Button
    '
    Public Shared Changed As Boolean
    '
    ' setzt den Wertebereich
    '
    Public Enum RangeValue
        ''' <summary>
        ''' Num_Real has value 0, so it is the default of any RangeValue field. The Plus members are
        ''' handled like their plain counterparts wherever this code checks them.
        ''' </summary>
        Num_Real
        Num_Integer
        Num_RealPlus
        Num_IntegerPlus
        Text
    End Enum

    ''' <summary>
    ''' True when the OS major version is above 5, which turns off the Tab emulation in KeyDown.
    ''' </summary>
    Private Shared OsVista As Boolean = System.Environment.OSVersion.Version.Major > 5

    Private _RangeOfValue As RangeValue
    ''' <summary>
    ''' Default range is 0 to 100. Min is also written into an empty numeric field when it is
    ''' positive.
    ''' </summary>
    Private _Min As Double = 0
    Private _Max As Double = 100
    '
    ' setzt den Wert des Controls 0 = OK
    '
    Private _Error As Integer
    '
    ' zwischenspeicher Alt-Wert
    '
    Private _PreText As String

    '
    ' System Dezimaltrennzeichen
    '
    Dim _NumberDecimalSeparator As Char = CType(NumberFormatInfo.CurrentInfo.NumberDecimalSeparator, Char)

    <System.ComponentModel.DescriptionAttribute("zulässiger Zahlenbereich"), CategoryAttribute("Wertebereich")> _
    Public Property RangeOfValue() As RangeValue
        Get
            Return _RangeOfValue
        End Get
        Set(ByVal Value As RangeValue)
            _RangeOfValue = Value
        End Set
    End Property
    <DescriptionAttribute("untere Grenze für den Wertebereich"), CategoryAttribute("Wertebereich")> _
    Public Property Min() As Double
        Get
            Return _Min
        End Get
        Set(ByVal Value As Double)
            _Min = Value
        End Set
    End Property
    <DescriptionAttribute("obere Grenze für den Wertebereich"), CategoryAttribute("Wertebereich")> _
    Public Property Max() As Double
        Get
            Return _Max
        End Get
        Set(ByVal Value As Double)
            _Max = Value
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("aktueller Wert"), System.ComponentModel.CategoryAttribute("Wertebereich")> _
    Public Property Value() As String
        Get
            Try
                ' Integer modes convert through CType to Integer, which rounds, and real modes
                ' through Double. Empty numeric text falls to the final "0", non-numeric text such
                ' as "abc" is caught and gives "0", and text mode returns the text or "".
                If Text <> "" Then
                    Select Case _RangeOfValue
                        Case RangeValue.Num_Integer, RangeValue.Num_IntegerPlus
                            Return CType(Text, Integer).ToString
                        Case RangeValue.Num_Real, RangeValue.Num_RealPlus
                            Return CType(Text, Double).ToString
                        Case Else
                            Return Text
                    End Select
                Else
                    If _RangeOfValue = RangeValue.Text Then
                        Return ""
                    End If
                End If
            Catch
                If _RangeOfValue = RangeValue.Text Then
                    Return ""
                Else
                    Return "0"
                End If
            End Try
            Return "0"
        End Get
        Set(ByVal Value As String)
            Text = Value
        End Set
    End Property

    Public ReadOnly Property NotError() As Boolean
        Get
            ' 110 is below Min, 120 above Max, and 130 a formula or conversion failure; Enter,
            ' Click and a passing validation set 0.
            Return _Error = 0
        End Get
    End Property

    '
    ' setzen vom Wa von TAB für KEy UP
    '
    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)

        Dim eKey As Integer = System.Convert.ToInt32(e.KeyChar)

        ' Escape (27) and Return (13) skip the base call, so the KeyPress event and its filter
        ' never run for them; KeyDown still sees both.
        If eKey = Keys.Escape Or eKey = Keys.Return Then
            e.Handled = True
        Else
            MyBase.OnKeyPress(e)
        End If

    End Sub
    '
    ' wenn ein formatfeld den Focus bekommt
    '
    Private Sub NumEdit_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Text selektieren
        Me.Select(0, Me.Text.Length)
        ' Fehler zurücksetzen
        _Error = 0
        '
        ' speichern des Alt-Wertes
        '
        _PreText = Me.Text
    End Sub
    '
    ' wenn ein formatfeld den Focus bekommt bei Click
    '
    Private Sub NumEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Fehler zurücksetzen
        _Error = 0
        '
        ' speichern des Alt-Wertes
        '
        _PreText = Me.Text
    End Sub
    '
    ' bei Verlassen eines Formatfeldes
    '
    Private Sub NumEdit_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Validated

        Dim Result As Double

        ' Hidden fields raise no message box and never pull focus back.
        If Not Me.Visible Then
            Exit Sub
        End If
        ' Each check starts without the error of an earlier one.
        _Error = 0

        Try

            If _RangeOfValue <> RangeValue.Text Then
                If Text = "" Then

                    ' With Min = 5 an empty field becomes "5"; with Min at or below 0 it becomes
                    ' "0".
                    If _Min <= 0 Then
                        Text = "0"
                    End If
                    If _Min > 0 Then
                        Text = _Min.ToString
                    End If
                End If
            Else
                Return
            End If

            ADFormularParser.Obj.Formular = Me.Text
            Result = ADFormularParser.Obj.Result

            If ADFormularParser.Obj.IsError Then
                ' Focus raises Enter, which clears _Error, so the code is set only after it.
                Me.Focus()
                _Error = 130
                Exit Sub
            End If


            ' When IsOneValue is false, the result replaces the text. Integer modes round halves
            ' to even, so 2.5 gives "2".
            If Not ADFormularParser.Obj.IsOneValue Then

                Select Case _RangeOfValue
                    Case RangeValue.Num_Integer, RangeValue.Num_IntegerPlus
                        Me.Text = System.Math.Round(Result).ToString("0")
                    Case RangeValue.Num_Real, RangeValue.Num_RealPlus
                        Me.Text = Result.ToString
                End Select
            End If

            ' A text that does not convert throws into the Catch. If Min exceeds Max, the later
            ' code 120 is the one kept.
            If CType(Text, Double) < _Min Then
                MsgBox(Text & " < " & _Min.ToString & " !", _
                 MsgBoxStyle.OkOnly + _
                 MsgBoxStyle.Critical, _
                 "Eingabefehler")
                _Error = 110
            End If

            If CType(Text, Double) > _Max Then
                MsgBox(Text & " > " & _Max.ToString & " !", _
                 MsgBoxStyle.OkOnly + _
                 MsgBoxStyle.Critical, _
                 "Eingabefehler")
                _Error = 120
            End If

            If _Error <> 0 Then
                ' Focus raises Enter, which resets _Error, so the code is set again after it.
                Dim ErrorCode As Integer = _Error
                Me.Focus()
                _Error = ErrorCode
            Else
                ' The comparison uses the text after any rewrite above against the baseline from
                ' Enter or Click.
                If Me.Text <> _PreText Then
                    ' Event wenn geändert
                    RaiseEvent AfterChanged(Me, System.EventArgs.Empty)
                End If
            End If
        Catch ex As Exception
            ' A value that does not convert counts as an input error, as a formula error does.
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Focus()
            _Error = 130
        End Try

    End Sub
    '
    ' ist alles OK
    '
    Private Sub NumEdit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim keyAsc As Integer

        ' A single flag shared by all instances and set on each filtered key press; nothing here
        ' clears it.
        NumEdit.Changed = True

        If Me.RangeOfValue = RangeValue.Text Then Exit Sub

        keyAsc = Asc(e.KeyChar)

        ' BackSpace
        If keyAsc = 8 Then Exit Sub
        '
        ' Punkt und komma bei Integer ungültig
        '
        If keyAsc = 44 Or keyAsc = 46 Then
            If Me.RangeOfValue = RangeValue.Num_Integer Or Me.RangeOfValue = RangeValue.Num_IntegerPlus Then
                e.Handled = True
            Else
                ' A period or comma other than the culture's separator is swallowed. AppendText
                ' adds the culture's separator at the end, caret included, when the text has none.
                If e.KeyChar <> _NumberDecimalSeparator Then
                    ' nur ein Dezimaltrennzeichen
                    ' Sicherstellen, dass keins in der Text-Property vorhanden ist
                    e.Handled = True
                    If Not (Me.Text.IndexOf(_NumberDecimalSeparator) >= 0 And Me.Text.IndexOf(_NumberDecimalSeparator) < Me.Text.Length) Then
                        Me.AppendText(_NumberDecimalSeparator)
                    End If
                End If
            End If
            Exit Sub
        End If
        ' Vorzeichen
        If keyAsc = 45 Then Exit Sub
        ' Zahlen 0 -9
        If keyAsc >= 48 And keyAsc <= 57 Then Exit Sub
    End Sub
    '
    ' wenn eine Taste gedrückt wird
    '
    Private Sub NumEdit_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Escape works on every system: it restores the baseline before Cancel is raised.
        Select Case e.KeyCode
            Case Keys.Up
                If Not OsVista Then SendKeys.Send("+{TAB}")
            Case Keys.Down
                If Not OsVista Then SendKeys.Send("{TAB}")
            Case Keys.Enter
                If Not OsVista Then SendKeys.Send("{TAB}")
            Case Keys.Escape
                Me.Text = _PreText
                ' Event wenn geändert
                RaiseEvent Cancel(Me, System.EventArgs.Empty)
        End Select
    End Sub
End Class
