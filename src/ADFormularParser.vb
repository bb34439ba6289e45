Imports System.Globalization

''' <summary>
''' Works out the arithmetic a user types into a numeric field: numbers in the current culture's
''' format, + - * / with the usual precedence, parentheses and a leading sign; spaces are ignored.
''' NumEdit and NumComboBox share Obj.
''' </summary>
Public Class ADFormularParser

    Public Shared ReadOnly Obj As New ADFormularParser

    Private _Formular As String = ""
    Private _Result As Double
    Private _IsError As Boolean
    Private _IsOneValue As Boolean
    ' The formula without spaces and the position read next in it.
    Private _Text As String
    Private _Pos As Integer

    ''' <summary>
    ''' Setting the text works it out at once.
    ''' </summary>
    Public Property Formular() As String
        Get
            Return _Formular
        End Get
        Set(ByVal Value As String)
            Dim dVal As Double
            _Formular = Value
            _Text = Value.Replace(" ", "")
            _Pos = 0
            _Result = 0
            Try
                _Result = Expression()
                ' Anything left over, such as an unopened ")", is no formula.
                _IsError = _Pos < _Text.Length
            Catch
                _IsError = True
            End Try
            _IsOneValue = Not _IsError And Double.TryParse(_Text, NumberStyles.AllowLeadingSign Or NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture, dVal)
        End Set
    End Property

    Public ReadOnly Property Result() As Double
        Get
            Return _Result
        End Get
    End Property

    ''' <summary>
    ''' True for text that is no formula and for a division by zero.
    ''' </summary>
    Public ReadOnly Property IsError() As Boolean
        Get
            Return _IsError
        End Get
    End Property

    ''' <summary>
    ''' True when the text is a single number, a sign allowed, with nothing to work out.
    ''' </summary>
    Public ReadOnly Property IsOneValue() As Boolean
        Get
            Return _IsOneValue
        End Get
    End Property

    ' Expression = Term { ("+" | "-") Term }
    Private Function Expression() As Double
        Dim Value As Double = Term()
        Do While _Pos < _Text.Length
            Select Case _Text(_Pos)
                Case "+"c
                    _Pos += 1
                    Value += Term()
                Case "-"c
                    _Pos += 1
                    Value -= Term()
                Case Else
                    Exit Do
            End Select
        Loop
        Return Value
    End Function

    ' Term = Factor { ("*" | "/") Factor }
    Private Function Term() As Double
        Dim Value As Double = Factor()
        Dim Divisor As Double
        Do While _Pos < _Text.Length
            Select Case _Text(_Pos)
                Case "*"c
                    _Pos += 1
                    Value *= Factor()
                Case "/"c
                    _Pos += 1
                    Divisor = Factor()
                    If Divisor = 0 Then Throw New DivideByZeroException()
                    Value /= Divisor
                Case Else
                    Exit Do
            End Select
        Loop
        Return Value
    End Function

    ' Factor = [ "+" | "-" ] ( Number | "(" Expression ")" )
    Private Function Factor() As Double
        Dim Value As Double
        Dim Start As Integer
        Dim Separator As String = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        If _Pos < _Text.Length AndAlso (_Text(_Pos) = "+"c Or _Text(_Pos) = "-"c) Then
            _Pos += 1
            If _Text(_Pos - 1) = "-"c Then Return -Factor()
            Return Factor()
        End If
        If _Pos < _Text.Length AndAlso _Text(_Pos) = "("c Then
            _Pos += 1
            Value = Expression()
            If _Pos >= _Text.Length OrElse _Text(_Pos) <> ")"c Then Throw New FormatException("')' missing")
            _Pos += 1
            Return Value
        End If
        Start = _Pos
        Do While _Pos < _Text.Length AndAlso (Char.IsDigit(_Text(_Pos)) Or Separator.IndexOf(_Text(_Pos)) >= 0)
            _Pos += 1
        Loop
        ' An empty or malformed number throws, which makes the formula an error.
        Return Double.Parse(_Text.Substring(Start, _Pos - Start), NumberStyles.AllowDecimalPoint, CultureInfo.CurrentCulture)
    End Function
End Class
