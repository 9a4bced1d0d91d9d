' Stand-in for the SolidWorks API: reads the plain text drawing file that OpenDoc7 opens (format in
' FORMAT.md). A line "TypeName [name]" makes an object of that stand-in type below the nearest less
' indented object; a line "Member = values" sets what that member of the object returns. Values are
' numbers, true/false, "quoted text", bare words, and [ ... ] for a nested array; one value is held as
' it is, several (or none) as an Object array: "[ 5 ]" is an array of one.
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO

Namespace SolidWorks.Interop.sldworks

    Public Module DrawingFile

        Public Function Load(path As String) As SwObject
            Dim root As SwObject = Nothing
            Dim stack As New List(Of KeyValuePair(Of Integer, SwObject))
            For Each raw In File.ReadAllLines(path)
                Dim text = raw.Trim()
                If text = "" OrElse text.StartsWith("#") Then Continue For
                Dim indent = raw.Length - raw.TrimStart().Length
                Do While stack.Count > 0 AndAlso stack(stack.Count - 1).Key >= indent
                    stack.RemoveAt(stack.Count - 1)
                Loop
                Dim owner = If(stack.Count = 0, Nothing, stack(stack.Count - 1).Value)
                Dim eq = text.IndexOf("="c)
                If eq > 0 AndAlso Not text.Substring(0, eq).Trim().Contains(" ") Then
                    If owner Is Nothing Then Throw New InvalidDataException(path & ": value before any object: " & text)
                    owner.SetV(text.Substring(0, eq).Trim(), ParseValue(text.Substring(eq + 1)))
                Else
                    Dim sp = text.IndexOf(" "c)
                    Dim typeName = If(sp < 0, text, text.Substring(0, sp))
                    Dim t = GetType(SwObject).Assembly.GetType("SolidWorks.Interop.sldworks." & typeName, False, True)
                    If t Is Nothing OrElse Not GetType(SwObject).IsAssignableFrom(t) Then
                        Throw New InvalidDataException(path & ": unknown object type " & typeName)
                    End If
                    Dim obj = DirectCast(Activator.CreateInstance(t), SwObject)
                    obj.TypeName = t.Name
                    obj.Name = If(sp < 0, "", Unquote(text.Substring(sp + 1).Trim()))
                    If owner Is Nothing Then
                        If root IsNot Nothing Then Throw New InvalidDataException(path & ": a second top object " & text)
                        root = obj
                    Else
                        owner.AddKid(obj)
                    End If
                    stack.Add(New KeyValuePair(Of Integer, SwObject)(indent, obj))
                End If
            Next
            Return root
        End Function

        ''' <summary>Parses the text after "=": one value, or an Object array of several.</summary>
        Public Function ParseValue(text As String) As Object
            Dim tokens = Tokenize(text)
            Dim pos = 0
            Dim items = ParseList(tokens, pos)
            If items.Count = 1 Then Return items(0)
            Return items.ToArray()
        End Function

        Private Function ParseList(tokens As List(Of String), ByRef pos As Integer) As List(Of Object)
            Dim items As New List(Of Object)
            Do While pos < tokens.Count
                Dim tok = tokens(pos)
                pos += 1
                If tok = "]" Then Exit Do
                If tok = "[" Then
                    items.Add(ParseList(tokens, pos).ToArray())
                Else
                    items.Add(Atom(tok))
                End If
            Loop
            Return items
        End Function

        Private Function Atom(tok As String) As Object
            If tok.StartsWith("""") Then Return Unquote(tok)
            Dim d As Double
            If Double.TryParse(tok, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            If String.Equals(tok, "true", StringComparison.OrdinalIgnoreCase) Then Return True
            If String.Equals(tok, "false", StringComparison.OrdinalIgnoreCase) Then Return False
            If String.Equals(tok, "nothing", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return tok
        End Function

        Private Function Unquote(s As String) As String
            If s.Length >= 2 AndAlso s.StartsWith("""") AndAlso s.EndsWith("""") Then Return s.Substring(1, s.Length - 2).Replace("\n", vbLf)
            Return s
        End Function

        Private Function Tokenize(text As String) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i = 0
            Do While i < text.Length
                Dim c = text(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "["c OrElse c = "]"c Then
                    tokens.Add(c.ToString())
                    i += 1
                ElseIf c = """"c Then
                    Dim j = text.IndexOf(""""c, i + 1)
                    If j < 0 Then j = text.Length - 1
                    tokens.Add(text.Substring(i, j - i + 1))
                    i = j + 1
                Else
                    Dim j = i
                    Do While j < text.Length AndAlso Not Char.IsWhiteSpace(text(j)) AndAlso text(j) <> "["c AndAlso text(j) <> "]"c
                        j += 1
                    Loop
                    tokens.Add(text.Substring(i, j - i))
                    i = j
                End If
            Loop
            Return tokens
        End Function
    End Module

End Namespace
