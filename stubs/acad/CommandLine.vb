' Stand-in for the host's command line: it opens a new drawing, loads a plug-in as the host does,
' and then reads lines: LISP (the least that drives the plug-ins) or commands.
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Namespace Acad

    ''' <summary>A LISP symbol as it is read; its name compares without case.</summary>
    Public Class LispSymbol
        Public ReadOnly Name As String

        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Overrides Function ToString() As String
            Return Name.ToUpperInvariant()
        End Function
    End Class

    Public Class CommandLine
        Private Const RTNORM As Integer = 5100
        Private Const RTERROR As Integer = -5001

        ''' <summary>The running command line, which the native entry points serve.</summary>
        Public Shared Property Current As CommandLine

        ''' <summary>The LISP symbols and their values.</summary>
        Public ReadOnly Symbols As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_functions As New Dictionary(Of String, Func(Of List(Of Object), Object))(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_commands As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_instances As New Dictionary(Of Type, Object)
        Private ReadOnly m_output As TextWriter

        Public Shared Sub Main(args As String())
            If args.Length <> 1 Then
                Console.Error.WriteLine("usage: mono acad.exe PLUGIN.dll")
                Environment.Exit(2)
            End If
            Run(args(0), Console.In, Console.Out)
        End Sub

        ''' <summary>Loads the plug-in into a new drawing and runs each line of the input.</summary>
        Public Shared Sub Run(plugin As String, input As TextReader, output As TextWriter)
            HostApplicationServices.WorkingDatabase = New Database()
            Application.DocumentManager = New DocumentCollection(New Document(New Editor(input, output)))
            Current = New CommandLine(output)
            acadSetHandlers(s_getSym, s_putSym, s_invoke)
            Dim apps = Current.Load(Assembly.LoadFrom(plugin))
            Dim line = input.ReadLine()
            While line IsNot Nothing
                Current.Execute(line.Trim())
                line = input.ReadLine()
            End While
            For Each app In apps
                app.Terminate()
            Next
            output.Flush()
        End Sub

        Private Sub New(output As TextWriter)
            m_output = output
        End Sub

        ''' <summary>Starts each extension application and registers the functions and commands.</summary>
        Private Function Load(plugin As Assembly) As List(Of IExtensionApplication)
            Dim apps As New List(Of IExtensionApplication)
            For Each type In plugin.GetTypes()
                If GetType(IExtensionApplication).IsAssignableFrom(type) AndAlso Not type.IsAbstract Then
                    Dim app = CType(InstanceOf(type), IExtensionApplication)
                    app.Initialize()
                    apps.Add(app)
                End If
                For Each method In type.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                    Dim target = method
                    For Each attribute As LispFunctionAttribute In method.GetCustomAttributes(GetType(LispFunctionAttribute), False)
                        m_functions(attribute.GlobalName) = Function(args) CallPlugin(target, args)
                    Next
                    For Each attribute As CommandMethodAttribute In method.GetCustomAttributes(GetType(CommandMethodAttribute), False)
                        m_commands(attribute.GlobalName) = target
                    Next
                Next
            Next
            Return apps
        End Function

        Private Function InstanceOf(type As Type) As Object
            If Not m_instances.ContainsKey(type) Then m_instances(type) = Activator.CreateInstance(type)
            Return m_instances(type)
        End Function

        ''' <summary>Calls a plug-in's method as the host does, with the exception it throws.</summary>
        Private Function Invoke(method As MethodInfo, args As Object()) As Object
            Try
                Return method.Invoke(If(method.IsStatic, Nothing, InstanceOf(method.DeclaringType)), args)
            Catch ex As TargetInvocationException
                Throw ex.InnerException
            End Try
        End Function

        ''' <summary>A LISP function of the plug-in: the arguments go over as a ResultBuffer.</summary>
        Private Function CallPlugin(method As MethodInfo, args As List(Of Object)) As Object
            Dim buffer = If(args.Count = 0, Nothing, New ResultBuffer(ToTypedValues(args).ToArray()))
            Dim result = Invoke(method, {buffer})
            If TypeOf result Is ResultBuffer Then Return FromTypedValues(CType(result, ResultBuffer).AsArray())
            Return result
        End Function

        Private Sub Execute(line As String)
            Try
                If line = "" Then Return
                If line.StartsWith("(") Then
                    Dim position = 0
                    Dim value As Object = Nothing
                    While position < line.Length
                        value = Eval(Read(line, position))
                        SkipSpace(line, position)
                    End While
                    m_output.WriteLine(Print(value))
                ElseIf m_commands.ContainsKey(line) Then
                    Invoke(m_commands(line), Nothing)
                    m_output.WriteLine()
                Else
                    m_output.WriteLine("Unknown command """ & line.ToUpperInvariant() & """.")
                End If
            Catch ex As System.Exception
                m_output.WriteLine("; error: " & ex.Message)
            End Try
        End Sub

#Region "LISP"
        Private Shared Sub SkipSpace(text As String, ByRef position As Integer)
            While position < text.Length AndAlso Char.IsWhiteSpace(text(position))
                position += 1
            End While
        End Sub

        ''' <summary>Reads one expression: a list, a string, an integer, a real or a symbol.</summary>
        Private Shared Function Read(text As String, ByRef position As Integer) As Object
            SkipSpace(text, position)
            If position >= text.Length Then Throw New System.Exception("malformed list on input")
            Dim c = text(position)
            If c = "("c Then
                position += 1
                Dim items As New List(Of Object)
                SkipSpace(text, position)
                While position >= text.Length OrElse text(position) <> ")"c
                    items.Add(Read(text, position))
                    SkipSpace(text, position)
                End While
                position += 1
                Return items
            ElseIf c = ")"c Then
                Throw New System.Exception("extra right paren on input")
            ElseIf c = """"c Then
                Dim value As New Text.StringBuilder()
                position += 1
                While position < text.Length AndAlso text(position) <> """"c
                    If text(position) = "\"c AndAlso position + 1 < text.Length Then
                        position += 1
                        ' Only \n and \t become control characters here, and any other escaped
                        ' character is kept as itself, so \r gives r; AutoLISP reads \r as a
                        ' return and \e as escape.
                        value.Append(If(text(position) = "n"c, ControlChars.Lf, If(text(position) = "t"c, ControlChars.Tab, text(position))))
                    Else
                        value.Append(text(position))
                    End If
                    position += 1
                End While
                If position >= text.Length Then Throw New System.Exception("malformed string on input")
                position += 1
                Return value.ToString()
            End If
            Dim start = position
            While position < text.Length AndAlso Not Char.IsWhiteSpace(text(position)) AndAlso "()""".IndexOf(text(position)) < 0
                position += 1
            End While
            ' A quote sign is not special here, so 'x reads as a symbol named 'x, where AutoLISP
            ' reads it as (quote x).
            Dim token = text.Substring(start, position - start)
            Dim whole As Integer, real As Double
            If Integer.TryParse(token, NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture, whole) Then Return whole
            If Double.TryParse(token, NumberStyles.Float, CultureInfo.InvariantCulture, real) Then Return real
            Return New LispSymbol(token)
        End Function

        Private Function Lookup(name As String) As Object
            Dim value As Object = Nothing
            Symbols.TryGetValue(name, value)
            Return value
        End Function

        Private Function Eval(expression As Object) As Object
            ' An unset symbol gives nil, and so does T, which nothing here sets; in AutoLISP T
            ' evaluates to itself.
            If TypeOf expression Is LispSymbol Then Return Lookup(CType(expression, LispSymbol).Name)
            Dim form = TryCast(expression, List(Of Object))
            If form Is Nothing Then Return expression
            If form.Count = 0 Then Return Nothing
            Dim head = TryCast(form(0), LispSymbol)
            If head Is Nothing Then Throw New System.Exception("bad function: " & Print(form(0)))
            Select Case head.Name.ToLowerInvariant()
                Case "setq"
                    Dim value As Object = Nothing
                    For i = 1 To form.Count - 1 Step 2
                        ' A trailing symbol with no value after it is set to nil here, where
                        ' AutoLISP stops with a too few arguments error.
                        value = If(i + 1 < form.Count, Eval(form(i + 1)), Nothing)
                        Symbols(CType(form(i), LispSymbol).Name) = value
                    Next
                    Return value
                Case "defun"
                    Dim name = CType(form(1), LispSymbol)
                    Dim names = CType(form(2), List(Of Object)).Cast(Of LispSymbol)().Select(Function(s) s.Name).ToList()
                    Dim body = form.Skip(3).ToList()
                    ' The function goes into a table apart from Symbols, so the symbol's value is
                    ' left as it was; in AutoLISP defun makes the function the symbol's value.
                    m_functions(name.Name) = Function(args) CallDefun(names, body, args)
                    Return name
                Case Else
                    Return CallFunction(head.Name, form.Skip(1).Select(AddressOf Eval).ToList())
            End Select
        End Function

        Private Function CallFunction(name As String, args As List(Of Object)) As Object
            ' Only the plug-in's LISP functions and defun'd ones are known here, so calling an
            ' AutoLISP built-in such as +, car or quote gives this error instead of its result.
            If Not m_functions.ContainsKey(name) Then Throw New System.Exception("no function definition: " & name.ToUpperInvariant())
            Return m_functions(name)(args)
        End Function

        ''' <summary>
        ''' Runs a defun'd function: its parameters, and the locals after "/", hold their values
        ''' only while it runs; its value is its last expression's.
        ''' </summary>
        Private Function CallDefun(names As List(Of String), body As List(Of Object), args As List(Of Object)) As Object
            Dim parameters = If(names.Contains("/"), names.IndexOf("/"), names.Count)
            If args.Count < parameters Then Throw New System.Exception("too few arguments")
            If args.Count > parameters Then Throw New System.Exception("too many arguments")
            Dim saved = names.Distinct(StringComparer.OrdinalIgnoreCase).ToDictionary(Function(n) n, AddressOf Lookup, StringComparer.OrdinalIgnoreCase)
            Try
                For i = 0 To names.Count - 1
                    Symbols(names(i)) = If(i < parameters, args(i), Nothing)
                Next
                Dim value As Object = Nothing
                For Each expression In body
                    value = Eval(expression)
                Next
                Return value
            Finally
                For Each pair In saved
                    Symbols(pair.Key) = pair.Value
                Next
            End Try
        End Function

        ''' <summary>The value as LISP prints it.</summary>
        Public Shared Function Print(value As Object) As String
            Select Case True
                Case value Is Nothing
                    Return "nil"
                Case TypeOf value Is Double
                    Dim text = CDbl(value).ToString("G6", CultureInfo.InvariantCulture)
                    Return If(text.IndexOfAny({"."c, "E"c, "N"c, "I"c}) < 0, text & ".0", text)
                Case TypeOf value Is String
                    Return """" & CStr(value).Replace("\", "\\").Replace("""", "\""").Replace(vbLf, "\n") & """"
                Case TypeOf value Is ObjectId
                    ' The hexadecimal text here is the object's handle; AutoCAD prints an entity
                    ' name that is not the handle.
                    Return "<Entity name: " & CType(value, ObjectId).Handle.ToString("X") & ">"
                Case TypeOf value Is SelectionSet
                    Return "<Selection set: " & CType(value, SelectionSet).Number & ">"
                Case TypeOf value Is List(Of Object)
                    Return "(" & String.Join(" ", CType(value, List(Of Object)).Select(AddressOf Print)) & ")"
                Case Else
                    Return Convert.ToString(value, CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>LISP values as a call hands them over: a list between ListBegin and ListEnd.</summary>
        Private Shared Function ToTypedValues(values As IEnumerable(Of Object)) As List(Of TypedValue)
            Dim result As New List(Of TypedValue)
            For Each value In values
                Select Case True
                    Case value Is Nothing
                        result.Add(New TypedValue(LispDataType.Nil))
                    Case TypeOf value Is Integer
                        Dim whole = CInt(value)
                        If whole >= Short.MinValue AndAlso whole <= Short.MaxValue Then
                            result.Add(New TypedValue(LispDataType.Int16, CShort(whole)))
                        Else
                            result.Add(New TypedValue(LispDataType.Int32, whole))
                        End If
                    Case TypeOf value Is Double
                        result.Add(New TypedValue(LispDataType.Double, value))
                    Case TypeOf value Is String
                        result.Add(New TypedValue(LispDataType.Text, value))
                    Case TypeOf value Is ObjectId
                        result.Add(New TypedValue(LispDataType.ObjectId, value))
                    Case TypeOf value Is SelectionSet
                        result.Add(New TypedValue(LispDataType.SelectionSet, value))
                    Case TypeOf value Is List(Of Object)
                        result.Add(New TypedValue(LispDataType.ListBegin))
                        result.AddRange(ToTypedValues(CType(value, List(Of Object))))
                        result.Add(New TypedValue(LispDataType.ListEnd))
                    Case Else
                        Throw New System.Exception("bad argument type: " & Print(value))
                End Select
            Next
            Return result
        End Function

        ''' <summary>A value handed back: one value is itself, several are a list, none is nil.</summary>
        Private Shared Function FromTypedValues(values As IList(Of TypedValue)) As Object
            Dim items = ReadValues(values, 0)
            Return If(items.Count = 0, Nothing, If(items.Count = 1, items(0), items))
        End Function

        Private Shared Function ReadValues(values As IList(Of TypedValue), ByRef position As Integer) As List(Of Object)
            Dim items As New List(Of Object)
            While position < values.Count
                Dim value = values(position)
                position += 1
                Select Case value.TypeCode
                    Case LispDataType.ListEnd
                        Exit While
                    Case LispDataType.ListBegin
                        Dim list = ReadValues(values, position)
                        items.Add(If(list.Count = 0, Nothing, list))
                    Case LispDataType.Nil
                        items.Add(Nothing)
                    Case LispDataType.Int16, LispDataType.Int32
                        items.Add(CInt(value.Value))
                    Case LispDataType.Double
                        items.Add(CDbl(value.Value))
                    Case LispDataType.Text
                        items.Add(CStr(value.Value))
                    Case Else
                        items.Add(value.Value)
                End Select
            End While
            Return items
        End Function

        ''' <summary>A value as acedGetSym and acedInvoke hand it back: a list gives its elements.</summary>
        Private Shared Function Allocate(value As Object) As IntPtr
            If value Is Nothing Then Return IntPtr.Zero
            Return ResultBuffer.Allocate(ToTypedValues(If(TryCast(value, List(Of Object)), New List(Of Object) From {value})))
        End Function
#End Region

#Region "Native entry points"
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
        Private Delegate Function GetSymHandler(name As IntPtr, ByRef result As IntPtr) As Integer
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
        Private Delegate Function PutSymHandler(name As IntPtr, value As IntPtr) As Integer
        <UnmanagedFunctionPointer(CallingConvention.Cdecl)>
        Private Delegate Function InvokeHandler(args As IntPtr, ByRef result As IntPtr) As Integer

        ' Kept here so that the pointers handed to native code stay valid.
        Private Shared ReadOnly s_getSym As GetSymHandler = AddressOf GetSym
        Private Shared ReadOnly s_putSym As PutSymHandler = AddressOf PutSym
        Private Shared ReadOnly s_invoke As InvokeHandler = AddressOf InvokeFunction

        <DllImport("acad.exe", CallingConvention:=CallingConvention.Cdecl)>
        Private Shared Sub acadSetHandlers(getSym As GetSymHandler, putSym As PutSymHandler, invoke As InvokeHandler)
        End Sub

        Private Shared Function GetSym(name As IntPtr, ByRef result As IntPtr) As Integer
            result = Allocate(Current.Lookup(Marshal.PtrToStringUni(name)))
            Return RTNORM
        End Function

        Private Shared Function PutSym(name As IntPtr, value As IntPtr) As Integer
            Current.Symbols(Marshal.PtrToStringUni(name)) = If(value = IntPtr.Zero, Nothing, FromTypedValues(ResultBuffer.Contents(value)))
            Return RTNORM
        End Function

        ''' <summary>
        ''' Calls the function that the first value names with the values after it (one list gives
        ''' its items). An error is printed and reported to the caller, not thrown through native code.
        ''' </summary>
        Private Shared Function InvokeFunction(args As IntPtr, ByRef result As IntPtr) As Integer
            Try
                Dim values = ResultBuffer.Contents(args)
                Dim name = CStr(values(0).Value)
                If Not Current.m_functions.ContainsKey(name) Then Return RTERROR
                Dim rest = values.Skip(1).ToList()
                Dim items = ReadValues(rest, 0)
                If items.Count = 1 AndAlso rest(0).TypeCode = LispDataType.ListBegin Then
                    items = If(TryCast(items(0), List(Of Object)), New List(Of Object))
                End If
                result = Allocate(Current.CallFunction(name, items))
                Return RTNORM
            Catch ex As System.Exception
                Current.m_output.WriteLine("; error: " & ex.Message)
                Return RTERROR
            End Try
        End Function
#End Region

    End Class

End Namespace
