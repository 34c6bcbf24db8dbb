' Stand-in for Visio 2003: evaluates ShapeSheet formulas as far as the add-in uses them: numbers,
' strings, &, + - * /, comparisons, cell references (also Sheet.N!Cell), GUARD, IF, ID, INDEX,
' STRSAME, TRIM, DOCMD and QUEUEMARKEREVENT. Any other function gives 0.
Imports System.Globalization

Namespace Microsoft.Office.Interop.Visio

    Friend Class FormulaEngine
        ''' <summary>Units a number may carry, in inches; "in." is tried before "in".</summary>
        Private Shared ReadOnly _units As Tuple(Of String, Double)() = {
            Tuple.Create("pt", 1 / 72), Tuple.Create("mm", 1 / 25.4), Tuple.Create("cm", 1 / 2.54),
            Tuple.Create("in.", 1.0), Tuple.Create("in", 1.0)}
        Private ReadOnly _shape As Shape
        Private ReadOnly _text As String
        Private ReadOnly _act As Boolean
        Private ReadOnly _depth As Integer
        Private _pos As Integer

        Private Sub New(ByVal shape As Shape, ByVal text As String, ByVal act As Boolean, ByVal depth As Integer)
            _shape = shape
            _text = text
            _act = act
            _depth = depth
        End Sub

        Friend Shared Function Evaluate(ByVal shape As Shape, ByVal formula As String, ByVal act As Boolean, Optional ByVal depth As Integer = 0) As Object
            If String.IsNullOrWhiteSpace(formula) OrElse depth > 40 Then Return ""
            Try
                Return New FormulaEngine(shape, formula, act, depth)._expr(True)
            Catch ex As FormatException
                ' A formula that fails to parse gives 0 here; Visio refuses such a formula with an
                ' error when it is set, so it never gets evaluated there.
                Return 0.0
            End Try
        End Function

        Friend Shared Function ToNumber(ByVal v As Object) As Double
            If TypeOf v Is Double Then Return CDbl(v)
            Dim d As Double
            If Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return 0
        End Function

        Friend Shared Function ToText(ByVal v As Object) As String
            If TypeOf v Is Double Then Return CDbl(v).ToString("0.####", CultureInfo.InvariantCulture)
            Return CStr(v)
        End Function

        Private Sub _skip()
            While _pos < _text.Length AndAlso Char.IsWhiteSpace(_text(_pos))
                _pos += 1
            End While
        End Sub

        Private Function _take(ByVal token As String) As Boolean
            _skip()
            If String.Compare(_text, _pos, token, 0, token.Length, True) = 0 Then
                _pos += token.Length
                Return True
            End If
            Return False
        End Function

        ''' <summary>Parses one expression; when run is False it is only skipped (an IF branch not taken).</summary>
        Private Function _expr(ByVal run As Boolean) As Object
            Dim left As Object = _concat(run)
            For Each op As String In New String() {"<>", "<=", ">=", "=", "<", ">"}
                If _take(op) Then
                    Dim right As Object = _concat(run)
                    If Not run Then Return 0.0
                    Dim cmp As Integer
                    If TypeOf left Is Double AndAlso TypeOf right Is Double Then
                        cmp = CDbl(left).CompareTo(CDbl(right))
                    Else
                        cmp = String.Compare(ToText(left), ToText(right), True)
                    End If
                    Dim result As Boolean = (op = "=" And cmp = 0) Or (op = "<>" And cmp <> 0) Or (op = "<" And cmp < 0) Or
                        (op = ">" And cmp > 0) Or (op = "<=" And cmp <= 0) Or (op = ">=" And cmp >= 0)
                    Return If(result, 1.0, 0.0)
                End If
            Next
            Return left
        End Function

        Private Function _concat(ByVal run As Boolean) As Object
            Dim v As Object = _sum(run)
            While _take("&")
                v = ToText(v) & ToText(_sum(run))
            End While
            Return v
        End Function

        Private Function _sum(ByVal run As Boolean) As Object
            Dim v As Object = _product(run)
            Do
                If _take("+") Then
                    v = ToNumber(v) + ToNumber(_product(run))
                ElseIf _take("-") Then
                    v = ToNumber(v) - ToNumber(_product(run))
                Else
                    Return v
                End If
            Loop
        End Function

        Private Function _product(ByVal run As Boolean) As Object
            Dim v As Object = _unary(run)
            Do
                If _take("*") Then
                    v = ToNumber(v) * ToNumber(_unary(run))
                ElseIf _take("/") Then
                    Dim d As Double = ToNumber(_unary(run))
                    ' Division by zero gives 0 here, where Visio gives an error result for the
                    ' cell instead of a number.
                    v = If(d = 0, 0.0, ToNumber(v) / d)
                Else
                    Return v
                End If
            Loop
        End Function

        Private Function _unary(ByVal run As Boolean) As Object
            If _take("-") Then Return -ToNumber(_unary(run))
            Return _primary(run)
        End Function

        Private Function _primary(ByVal run As Boolean) As Object
            _skip()
            If _pos >= _text.Length Then Throw New FormatException()
            Dim ch As Char = _text(_pos)
            If ch = """"c Then Return _string()
            If ch = "("c Then
                _pos += 1
                Dim v As Object = _expr(run)
                _take(")")
                Return v
            End If
            If Char.IsDigit(ch) OrElse ch = "."c Then Return _number()
            Dim start As Integer = _pos
            While _pos < _text.Length AndAlso (Char.IsLetterOrDigit(_text(_pos)) OrElse "_.!".IndexOf(_text(_pos)) >= 0)
                _pos += 1
            End While
            If _pos = start Then Throw New FormatException()
            Dim name As String = _text.Substring(start, _pos - start)
            If _take("(") Then Return _call(name, run)
            If Not run Then Return 0.0
            If String.Compare(name, "TRUE", True) = 0 Then Return 1.0
            If String.Compare(name, "FALSE", True) = 0 Then Return 0.0
            Return _reference(name)
        End Function

        Private Function _string() As Object
            Dim sb As New Text.StringBuilder
            _pos += 1
            While _pos < _text.Length
                If _text(_pos) = """"c Then
                    If _pos + 1 < _text.Length AndAlso _text(_pos + 1) = """"c Then
                        sb.Append(""""c)
                        _pos += 2
                        Continue While
                    End If
                    _pos += 1
                    Exit While
                End If
                sb.Append(_text(_pos))
                _pos += 1
            End While
            Return sb.ToString()
        End Function

        Private Function _number() As Object
            Dim start As Integer = _pos
            While _pos < _text.Length AndAlso (Char.IsDigit(_text(_pos)) OrElse _text(_pos) = "."c)
                _pos += 1
            End While
            Dim v As Double = Double.Parse(_text.Substring(start, _pos - start), CultureInfo.InvariantCulture)
            ' Only pt, mm, cm and in are read; any other suffix, such as ft, is left unread and
            ' the number counts as inches, where Visio converts it. Text left after a complete
            ' expression is ignored, so "2 ft" evaluates to 2.
            For Each unit As Tuple(Of String, Double) In _units
                If _take(unit.Item1) Then Return v * unit.Item2
            Next
            Return v
        End Function

        Private Function _reference(ByVal name As String) As Object
            Dim target As Shape = _shape
            Dim bang As Integer = name.IndexOf("!"c)
            If bang > 0 Then
                Dim id As Integer
                If _shape.ContainingPage Is Nothing OrElse Not Integer.TryParse(name.Substring(6, bang - 6), id) Then Return 0.0
                Try
                    target = _shape.ContainingPage.Shapes.ItemFromID(id)
                Catch ex As ArgumentException
                    Return 0.0
                End Try
                name = name.Substring(bang + 1)
            End If
            If target.CellExists(name, 0) = 0 Then Return 0.0
            Return Evaluate(target, target.Cells(name).FormulaU, False, _depth + 1)
        End Function

        Private Function _args(ByVal run As Boolean) As List(Of Object)
            Dim args As New List(Of Object)
            If _take(")") Then Return args
            Do
                args.Add(_expr(run))
            Loop While _take(",")
            _take(")")
            Return args
        End Function

        Private Function _call(ByVal name As String, ByVal run As Boolean) As Object
            Select Case name.ToUpperInvariant()
                Case "IF"
                    Dim cond As Double = ToNumber(_expr(run))
                    _take(",")
                    Dim yes As Object = _expr(run AndAlso cond <> 0)
                    Dim no As Object = 0.0
                    If _take(",") Then no = _expr(run AndAlso cond = 0)
                    _take(")")
                    Return If(cond <> 0, yes, no)
                Case "GUARD"
                    Return _args(run)(0)
                Case "INDEX"
                    Dim args As List(Of Object) = _args(run)
                    Dim items As String() = ToText(args(1)).Split(New String() {If(args.Count > 2, ToText(args(2)), ";")}, StringSplitOptions.None)
                    Dim i As Integer = CInt(ToNumber(args(0)))
                    Return If(i >= 0 AndAlso i < items.Length, items(i), "")
                Case "STRSAME"
                    Dim args As List(Of Object) = _args(run)
                    Return If(String.Compare(ToText(args(0)), ToText(args(1)), args.Count > 2 AndAlso ToNumber(args(2)) <> 0) = 0, 1.0, 0.0)
                Case "TRIM"
                    Return ToText(_args(run)(0)).Trim()
                Case "ID"
                    _args(run)
                    Return CDbl(_shape.ID)
                Case "DOCMD"
                    Dim command As Double = ToNumber(_args(run)(0))
                    If run AndAlso _act Then _shape.Application.DoCmd(CShort(command))
                    Return 0.0
                Case "QUEUEMARKEREVENT"
                    Dim marker As String = ToText(_args(run)(0))
                    If run AndAlso _act Then _shape.Application.QueueMarkerEvent(marker)
                    Return 0.0
                Case Else
                    _args(False)
                    Return 0.0
            End Select
        End Function
    End Class
End Namespace
