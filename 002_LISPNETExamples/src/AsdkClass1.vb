' Exposes demonstration routines that AutoCAD can call either as LISP functions or as commands,
' exchanging data with LISP through ResultBuffer lists of TypedValue items. Each LISP function
' receives the caller's arguments as one ResultBuffer, which is Nothing when none are passed, and
' most return a ResultBuffer that LISP sees as the function's result. Some routines prompt the
' user or show a dialog. The viewport routines read and edit database objects inside one
' transaction, and on each rejected input they abort it and reply with a one-item text message.
' Another group calls unmanaged host entry points to read and write LISP symbols and to invoke
' LISP functions, wrapping and freeing the native result buffers around each call; the class keeps
' no fields, so every method stands alone.
Imports acadApp = Autodesk.AutoCAD.ApplicationServices.Application
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports System
Imports System.Collections.Generic
Imports System.Text
Imports System.IO

Public Class AsdkClass1
	Implements IExtensionApplication

    ''' <summary>
    ''' Load and unload hooks required by IExtensionApplication; both are empty, so nothing is
    ''' prepared before the attributed functions run.
    ''' </summary>
    Public Sub Initialize() Implements IExtensionApplication.Initialize

    End Sub

    Public Sub Terminate() Implements IExtensionApplication.Terminate

    End Sub

    ''' <summary>
    ''' Registered as the LISP function Helloworld; prints one line and hands back whatever argument
    ''' list arrived, including Nothing when no arguments were given.
    ''' </summary>
    <LispFunction("Helloworld")> _
    Public Function dNetLispDemo01(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        'set the environment
        Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor

        ' Chr(10) ends the message with a line feed, so later command-line output starts on a new
        ' line.
        acCmdLn.WriteMessage("Hello World from .NET function" + Chr(10))

        Return myLispArgs
    End Function

    ''' <summary>
    ''' Reports the type code and value of the first argument only; later arguments are ignored and
    ''' the buffer is returned unchanged.
    ''' </summary>
    <LispFunction("getArg")> _
        Public Function dNetLispDemo02(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        'set the environment
        Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim arrayLispArgs As Array
        Dim lispvalue As TypedValue

        If myLispArgs Is Nothing Then
            acCmdLn.WriteMessage("No Arguments passed in" + Chr(10))
        Else
            arrayLispArgs = myLispArgs.AsArray() ' Convert the ResultBuffer to an object array
            lispvalue = arrayLispArgs.GetValue(0)
            acCmdLn.WriteMessage("TypeCode of argument = " & lispvalue.TypeCode.ToString() & Chr(10))
            acCmdLn.WriteMessage("Value of argument = " & lispvalue.Value.ToString() & Chr(10))
        End If

        Return myLispArgs
    End Function

    ''' <summary>
    ''' Takes three numbers x, y, z and returns three reals computed in sequence, where each sum
    ''' uses any value already updated above it.
    ''' </summary>
    <LispFunction("changeArgs")> _
        Public Function dNetLispDemo02a(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        'set the environment
        Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim arrayLispArgs As Array
        Dim lispvalue As TypedValue

        Dim x, y, z As Double
        Dim newArgs(2) As TypedValue
        Dim sendBack As ResultBuffer

        If myLispArgs Is Nothing Then
            acCmdLn.WriteMessage("No arguments" + Chr(10))
            Return myLispArgs
        End If

        arrayLispArgs = myLispArgs.AsArray() ' Convert the ResultBuffer to an object array
        ' At least three elements are required, and a fourth or later element is ignored; with
        ' fewer the original list is echoed back after a message.
        If arrayLispArgs.Length > 2 Then
            ' Get the first element
            lispvalue = arrayLispArgs.GetValue(0)
            ' The Object value is converted to Double on assignment, so LISP integers and reals
            ' are both accepted; a value that cannot be converted raises an exception.
            x = lispvalue.Value

            ' Get the second element
            lispvalue = arrayLispArgs.GetValue(1)
            y = lispvalue.Value

            ' Get the third element
            lispvalue = arrayLispArgs.GetValue(2)
            z = lispvalue.Value

            ' set new values.
            x = x + y
            y = y + z
            z = z + x

            'update the LISP arguments
            newArgs(0) = New TypedValue(LispDataType.Double, x)
            newArgs(1) = New TypedValue(LispDataType.Double, y)
            newArgs(2) = New TypedValue(LispDataType.Double, z)
            ' The fresh buffer replaces the input as the result; myLispArgs itself is not
            ' modified.
            sendBack = New ResultBuffer(newArgs)

            ' just send something back to LISP.
            ' If the Lisp Function was called at the command line you 
            ' would see the diplayed value.
            acCmdLn.WriteMessage("Updated arguments in .NET function" + Chr(10))
            Return sendBack
        Else
            acCmdLn.WriteMessage("Not enough arguments" + Chr(10))
            Return myLispArgs
        End If
    End Function

    ''' <summary>
    ''' Prompts for one entity and returns a one-element list holding its ObjectId, or nil when the
    ''' prompt does not end with OK. Any arguments passed in are ignored.
    ''' </summary>
    <LispFunction("getId")> _
        Public Function dNetLispDemo02b(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        'set the environment
        Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim myObjectId As ObjectId
        Dim sendBack As ResultBuffer

        Dim entOpt As New PromptEntityOptions("Select Entity")
        Dim entRes As PromptEntityResult
        Dim newArgs(0) As TypedValue

        entRes = acCmdLn.GetEntity(entOpt)
        ' Any status other than OK, such as a cancel, takes the nil path.
        If entRes.Status <> PromptStatus.OK Then
            'set the first argument in the return buffer as nil
            newArgs(0) = New TypedValue(LispDataType.Nil)
            sendBack = New ResultBuffer(newArgs)
            Return sendBack
        Else
            myObjectId = entRes.ObjectId
            newArgs(0) = New TypedValue(LispDataType.ObjectId, myObjectId)
            sendBack = New ResultBuffer(newArgs)
            Return sendBack
        End If

    End Function

    ''' <summary>
    ''' Works like getId but with a general selection prompt, returning the selection set as a
    ''' single LISP value, or nil when the selection does not finish with OK.
    ''' </summary>
    <LispFunction("getSelSet")> _
        Public Function dNetLispDemo02c(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        'set the environment
        Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim SelSet As SelectionSet
        Dim sendBack As ResultBuffer

        Dim selOpt As New PromptSelectionOptions()
        Dim selRes As PromptSelectionResult = acCmdLn.GetSelection(selOpt)
        Dim newArgs(0) As TypedValue

        If selRes.Status <> PromptStatus.OK Then
            'set the first argument in the return buffer as nil
            newArgs(0) = New TypedValue(LispDataType.Nil)
            sendBack = New ResultBuffer(newArgs)
            Return sendBack
        Else
            SelSet = selRes.Value
            newArgs(0) = New TypedValue(LispDataType.SelectionSet, SelSet)
            sendBack = New ResultBuffer(newArgs)
            acCmdLn.WriteMessage("Returning selection set" + Chr(10))
            Return sendBack
        End If

    End Function

    ''' <summary>
    ''' Shows the GardenPath dialog modally. If its bOK flag is True after it closes, returns four
    ''' values: tile radius, tile spacing, a load style string and a Light/Heavy string; otherwise
    ''' returns a list holding nil.
    ''' </summary>
    <LispFunction("dNetGpath")> _
    Public Function VBNetFunction(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        Dim radTile As Double
        Dim spaceBetTiles As Double
        Dim loadStyle As String
        Dim senRes As String
        Dim FrmGardenPathControls As New GardenPath
        ' ShowDialog blocks until the form closes; its controls are read afterwards, so the form
        ' is disposed only after that, on both branches.
        FrmGardenPathControls.ShowDialog()
        If FrmGardenPathControls.bOK = True Then

            'get values from form
            radTile = FrmGardenPathControls.tb_RadiusOfTile.Text
            spaceBetTiles = FrmGardenPathControls.tb_SpacingBetweenTiles.Text
            ' The radio buttons are tested in order, and when neither ActiveX nor Entmake is
            ' checked the style falls back to Command.
            If FrmGardenPathControls.rb_ActiveX.Checked Then
                loadStyle = "ActiveX"
            ElseIf FrmGardenPathControls.rb_Entmake.Checked Then
                loadStyle = "Entmake"
            Else
                loadStyle = "Command"
            End If
            ' Anything other than Lightweight being checked yields Heavy.
            If FrmGardenPathControls.rb_Lightweight.Checked Then
                senRes = "Light"
            Else
                senRes = "Heavy"
            End If

            ' Send back the values to the Lisp function
            ' If the dNetGpath function was called from the command line you 
            ' would see the returned values.
            Dim gPathArgs(3) As TypedValue
            ' Example: radius 0.5, spacing 0.25, with Entmake and Lightweight selected, gives (0.5
            ' 0.25 "Entmake" "Light").
            gPathArgs(0) = New TypedValue(LispDataType.Double, radTile)
            gPathArgs(1) = New TypedValue(LispDataType.Double, spaceBetTiles)
            gPathArgs(2) = New TypedValue(LispDataType.Text, loadStyle)
            gPathArgs(3) = New TypedValue(LispDataType.Text, senRes)

            Dim sendBack As New ResultBuffer(gPathArgs)
            FrmGardenPathControls.Dispose()

            Return sendBack
        Else
            Dim dNetCancel(0) As TypedValue
            dNetCancel(0) = New TypedValue(LispDataType.Nil)

            Dim sendBack As New ResultBuffer(dNetCancel)
            FrmGardenPathControls.Dispose()

            Return sendBack
        End If
    End Function

    ' Import aced for Get Symbol
    <System.Runtime.InteropServices.DllImport("acad.exe", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl, EntryPoint:="acedGetSym")> _
    Public Shared Function acedGetSym(ByVal args As String, <System.Runtime.InteropServices.Out()> ByRef result As IntPtr) As Integer
    End Function

    ' Import aced for Put Symbol
    <System.Runtime.InteropServices.DllImport("acad.exe", CharSet:=System.Runtime.InteropServices.CharSet.Unicode, CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl, EntryPoint:="acedPutSym")> _
    Public Shared Function acedPutSym(ByVal args As String, ByVal result As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Reads the value of a LISP symbol through acedGetSym. The native call fills rb with an
    ''' unmanaged result buffer. On success DisposableWrapper.Create wraps it as a ResultBuffer with
    ''' autoDelete True, so the caller owns the wrapper and must Dispose it to free the native
    ''' memory. Returns Nothing when the call fails or yields no buffer.
    ''' </summary>
    Public Shared Function AcadGetSym(ByVal varname As String) As ResultBuffer
        Dim rb As IntPtr = IntPtr.Zero
        Dim res As Integer = 0
        res = acedGetSym(varname, rb)

        ' The integer status is compared with the value of PromptStatus.OK, and both conditions
        ' must hold before the pointer is wrapped.
        If res = PromptStatus.OK AndAlso rb <> IntPtr.Zero Then
            Return DisposableWrapper.Create(GetType(ResultBuffer), rb, True)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Command GetSym: asks for a symbol name, fetches its value and prints one line per TypedValue
    ''' as type code -&gt; value, framed by dashed lines. Nothing is printed when the prompt is
    ''' cancelled or the lookup returns Nothing.
    ''' </summary>
    <CommandMethod("GetSym")> _
    Public Shared Sub GetSym()
        Dim ed As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim pr As PromptResult = ed.GetString(vbLf & "Name of LISP-Symbol: ")

        If pr.Status = PromptStatus.OK Then
            Dim rb As ResultBuffer = AcadGetSym(pr.StringResult)

            If Not rb Is Nothing Then
                ' Displaying the list of evaluated values for the variable
                Dim sb As New System.Text.StringBuilder()
                sb.Append(vbLf & "-----------------------------")

                For Each tv As TypedValue In rb
                    sb.AppendFormat(vbLf & "{0} -> {1}", tv.TypeCode, tv.Value.ToString())
                Next

                sb.Append(vbLf & "-----------------------------")
                ed.WriteMessage(sb.ToString())
                ' Frees the native buffer that AcadGetSym wrapped with autoDelete True.
                rb.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Command PutSym: asks for a symbol name and sets that symbol to the single string myNETSymbol
    ''' through acedPutSym, passing the native pointer of a managed ResultBuffer.
    ''' </summary>
    <CommandMethod("PutSym")> _
    Public Shared Sub PutSym()
        Dim ed As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
        Dim pr As PromptResult = ed.GetString(vbLf & "Name of LISP-Symbol: ")

        If pr.Status = PromptStatus.OK Then
            Dim rb As New ResultBuffer()
            rb.Add(New TypedValue(LispDataType.Text, "myNETSymbol"))
            Dim retVal As Integer = acedPutSym(pr.StringResult, rb.UnmanagedObject)
            ' The managed buffer is disposed right after the call and before the status check, so
            ' it is released on success and failure alike.
            rb.Dispose()

            ' Only a non-OK status is reported; success prints nothing.
            If retVal <> PromptStatus.OK Then
                ed.WriteMessage(vbLf + "Error using acedPutSym ")
            End If
        End If
    End Sub

    ' Import acedInvoke
    <System.Runtime.InteropServices.DllImport("acad.exe", CallingConvention:=System.Runtime.InteropServices.CallingConvention.Cdecl, EntryPoint:="acedInvoke")> _
    Private Shared Function acedInvoke(ByVal args As IntPtr, ByRef result As IntPtr) As Integer
    End Function

#Region "acedInvoke"
      ' This example shows how to integrate a custom command function written 
      ' in VB.NET with AutoCAD, and how to call up LISP functions from VB.NET.
      <LispFunction("testInvoke")> _
      Public Function TestAcedInvoke(ByVal myLispArgs As ResultBuffer) As ResultBuffer
         ' LISP function testInvoke: puts its first argument into a list passed to acedInvoke with
         ' c:myFunction as the function name, then returns a fixed one-element confirmation
         ' string. It throws if the invoke status is not OK.
         Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor

         ' With no arguments it prints a message and returns Nothing without invoking anything.
         If myLispArgs Is Nothing Then
            acCmdLn.WriteMessage("No Arguments passed in" & Chr(10))

            Return myLispArgs
         End If

         'Get the first argument
         Dim arrayLispArgs As Array
         arrayLispArgs = myLispArgs.AsArray()
         ' Only the first argument is used, and its Value is later wrapped as a Text item.
         Dim jump As TypedValue = arrayLispArgs(0)

         '-----------------------------------------------------------------------------
         ' Demonstrate how you can
         ' 1. Add a new command to AutoCAD using "defun c:myFunction" 
         '    that takes an integer argument.
         ' 2. Invoke the new command with acedInvoke
         '-----------------------------------------------------------------------------

         ' First, create the new AutoCAD command.  
         ' Command name is "c:myFunction", followed by a list of arguments
         ' enclosed between a list begin and a list end marker.
         ' For details see the ActiveX Automation Developer's Guide,
         ' Chapter:  Customizing AutoCAD -> Creating Commands and Executing AutoCAD.
         Dim defunArgs As New ResultBuffer()
         ' Buffer layout: the function name, then ListBegin, three items and ListEnd. For
         ' (testInvoke "abc") the items are "Some TEXT added in VB function", "abc" and 20.2.
         defunArgs.Add(New TypedValue(LispDataType.Text, "c:myFunction"))
         defunArgs.Add(New TypedValue(LispDataType.ListBegin, -1))
         defunArgs.Add(New TypedValue(LispDataType.Text, "Some TEXT added in VB function"))
         defunArgs.Add(New TypedValue(LispDataType.Text, jump.Value))
         defunArgs.Add(New TypedValue(LispDataType.Double, 20.2))
         defunArgs.Add(New TypedValue(LispDataType.ListEnd, -1))

         '----------------------------------------------------------------------------------
         Dim acres As Integer
         Dim res As IntPtr = IntPtr.Zero

         ' acedInvoke calls the function named by the first element, passing the elements that
         ' follow it. The result pointer res is not read, only released.
         acres = acedInvoke(defunArgs.UnmanagedObject, res)
         ' Disposing the temporary wrapper created with autoDelete True frees the native result
         ' buffer returned by this call.
         If res <> IntPtr.Zero Then DisposableWrapper.Create(GetType(ResultBuffer), res, True).Dispose()

         ' Cleanup defun arg buffer
         defunArgs.Dispose()

         ' The check comes after both buffers are released, so the exception leaves no native
         ' buffer behind.
         If acres <> PromptStatus.OK Then
            Throw New System.Exception("Something wrong")
         End If

         Dim sendBack As ResultBuffer
         Dim sendBackArgs(0) As TypedValue
         ' The return value does not carry the invoked function's result; it is always this fixed
         ' string.
         sendBackArgs(0) = New TypedValue(LispDataType.Text, "called c:myFunction")
         sendBack = New ResultBuffer(sendBackArgs)

         Return sendBack

      End Function


      ' This command will exercise the custom c:CH1 command
      ' by calling it directly with acedInvoke.  Note the use
      ' of acedInvoke with a resbuf.
      <CommandMethod("testInvoke")> _
      Public Shared Sub testInvokeByCommand()
         ' Command testInvoke, a separate registration from the LISP function of the same name:
         ' shows a message box, invokes C:CH1 through acedInvoke, then shows a second box. If the
         ' invoke fails, an exception is thrown after the buffers are freed and the second box is
         ' not shown.
         MsgBox("test1")

         '--------------------------------------------------------------------
         'Invoke this command in AutoCAD by calling it directly
         ' using acedInvoke.  Note use of resbuf in call.
         Dim rb As New ResultBuffer()
         ' The buffer holds only the function name, so C:CH1 receives no arguments.
         rb.Add(New TypedValue(LispDataType.Text, "C:CH1"))

         Dim err As Integer
         Dim vres As IntPtr = IntPtr.Zero
         err = acedInvoke(rb.UnmanagedObject, vres)
         If vres <> IntPtr.Zero Then DisposableWrapper.Create(GetType(ResultBuffer), vres, True).Dispose()

         rb.Dispose()
         If err <> PromptStatus.OK Then
            Throw New System.Exception("Something wrong")
         End If
         '--------------------------------------------------------------------
         MsgBox("test2")
      End Sub
#End Region

    ''' <summary>
    ''' Declared with an Object parameter and an ObjectId return rather than ResultBuffer. The two
    ''' message boxes show the runtime type and text of what arrives. The argument is then cast to
    ''' ResultBuffer and the first element's Value is returned as an ObjectId, so the first argument
    ''' must be an ObjectId value; another type, or no arguments, makes the cast or the conversion
    ''' throw.
    ''' </summary>
    <LispFunction("testnoresbuf")> _
    Public Function TestNoResBuf(ByVal t1 As Object) As ObjectId
        MsgBox(t1.GetType.ToString)
        MsgBox(t1.ToString)
        Dim ObjId As ObjectId
        Dim rb As ResultBuffer
        rb = CType(t1, ResultBuffer)
        ObjId = rb.AsArray()(0).Value
        Return ObjId
    End Function

    ''' <summary>
    ''' LISP function ChangeVPSettings sets per-viewport layer overrides. Arguments are a viewport
    ''' ObjectId, a layer name, and one or two override values, each either a color index (Int16) or
    ''' a linetype name (Text). Example: (ChangeVPSettings vp "Walls" 1 "HIDDEN") sets color 1 and
    ''' the HIDDEN linetype for layer Walls in that viewport. Each rejected input aborts the
    ''' transaction and returns a one-element text message.
    ''' </summary>
    <LispFunction("ChangeVPSettings")> _
    Public Shared Function vpSettings(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Dim Index As Short
        ' ColorSet and LineTypeset record which overrides were supplied, and only those are
        ' applied later.
        Dim ColorSet As Boolean = False 'flag set if color is set
        Dim LineTypeset As Boolean = False
        Dim linetypeid As New ObjectId
        Dim LinetypeName As String

        ' Every lookup and the final write share this one transaction; the Using block disposes it
        ' on every exit path, including the early returns.
        Dim trans As Transaction = acCurDb.TransactionManager.StartTransaction

        Using trans
            Try
                Dim ArgArr() As TypedValue

                ' A Nothing argument list makes AsArray throw; the exception lands in the Catch
                ' below, and the function returns the same Nothing.
                ArgArr = myLispArgs.AsArray

                ' Accepts exactly 3 or 4 elements.
                If ArgArr.Length < 3 Or ArgArr.Length > 4 Then
                    Dim EA(0) As TypedValue
                    EA(0) = New TypedValue(LispDataType.Text, "Need to pass 3 or 4 arguments to ChangeVPSettings")
                    Dim EAR As ResultBuffer = New ResultBuffer(EA)
                    trans.Abort()
                    Return EAR
                End If

                Dim Ent As DBObject
                Dim entid As ObjectId

                'check type of first arg - should be id of viewport,
                If ArgArr(0).TypeCode = LispDataType.ObjectId Then
                    entid = ArgArr(0).Value
                    Ent = trans.GetObject(entid, OpenMode.ForRead)
                    If TypeOf (Ent) Is Viewport Then
                        entid = ArgArr(0).Value
                    Else
                        Dim EA(0) As TypedValue
                        EA(0) = New TypedValue(LispDataType.Text, "Selected entity not A ViewPort")
                        Dim EAR As ResultBuffer = New ResultBuffer(EA)
                        trans.Abort()
                        Return EAR
                    End If
                Else
                    Dim EA(0) As TypedValue
                    EA(0) = New TypedValue(LispDataType.Text, "Problem with Argument 1 - Need ObjectID for viewport")
                    Dim EAR As ResultBuffer = New ResultBuffer(EA)
                    trans.Abort()
                    Return EAR
                End If

                'Check third argument : either color (number) or linetype (text)
                If ArgArr(2).TypeCode = LispDataType.Int16 Then
                    Index = ArgArr(2).Value
                    ColorSet = True
                    ' Only values above 255 are rejected at this point.
                    If Index > 255 Then
                        Dim EA(0) As TypedValue
                        EA(0) = New TypedValue(LispDataType.Text, "Color number for override needs to be less then 256")
                        Dim EAR As ResultBuffer = New ResultBuffer(EA)
                        trans.Abort()
                        Return EAR
                    End If
                ElseIf ArgArr(2).TypeCode = LispDataType.Text Then
                    LinetypeName = ArgArr(2).Value
                    ' The table is opened for read with openErased False. Has tests the name
                    ' before the indexer is used, so the lookup below only runs for a name the
                    ' table contains.
                    Dim lintyptbl As LinetypeTable = trans.GetObject(acCurDb.LinetypeTableId, OpenMode.ForRead, False)
                    Dim hasLT As Boolean = lintyptbl.Has(LinetypeName)
                    If hasLT = False Then
                        Dim EA(0) As TypedValue
                        EA(0) = New TypedValue(LispDataType.Text, LinetypeName & " linetype is unavailable")
                        Dim EAR As ResultBuffer = New ResultBuffer(EA)
                        trans.Abort()
                        Return EAR
                    Else
                        Dim ltypTblRec As LinetypeTableRecord = trans.GetObject(lintyptbl(LinetypeName), OpenMode.ForRead)
                        ' Only the record's ObjectId is kept, because the override later stores
                        ' this id.
                        linetypeid = ltypTblRec.ObjectId
                        LineTypeset = True
                    End If
                Else
                    Dim EA(0) As TypedValue
                    EA(0) = New TypedValue(LispDataType.Text, "Problem with value for argument 3 (color or Linetype)")
                    Dim EAR As ResultBuffer = New ResultBuffer(EA)
                    trans.Abort()
                    Return EAR
                End If

                ' The fourth argument is optional; with three arguments only the override from
                ' argument 3 is used.
                If ArgArr.Length = 4 Then
                    'Check 4th argument : either color (number) or linetype (text)
                    If ArgArr(3).TypeCode = LispDataType.Int16 Then
                        Index = ArgArr(3).Value
                        ColorSet = True
                        If Index > 255 Then
                            Dim EA(0) As TypedValue
                            EA(0) = New TypedValue(LispDataType.Text, "Color number for override needs to be less then 256")
                            Dim EAR As ResultBuffer = New ResultBuffer(EA)
                            trans.Abort()
                            Return EAR
                        End If
                    ElseIf ArgArr(3).TypeCode = LispDataType.Text Then
                        LinetypeName = ArgArr(3).Value
                        Dim lintyptbl As LinetypeTable = trans.GetObject(acCurDb.LinetypeTableId, OpenMode.ForRead, False)
                        Dim hasLT As Boolean = lintyptbl.Has(LinetypeName)
                        If hasLT = False Then
                            Dim EA(0) As TypedValue
                            EA(0) = New TypedValue(LispDataType.Text, LinetypeName & " linetype is unavailable")
                            Dim EAR As ResultBuffer = New ResultBuffer(EA)
                            trans.Abort()
                            Return EAR
                        Else
                            Dim ltypTblRec As LinetypeTableRecord = trans.GetObject(lintyptbl(LinetypeName), OpenMode.ForRead)
                            linetypeid = ltypTblRec.ObjectId
                            LineTypeset = True
                        End If
                    Else
                        Dim EA(0) As TypedValue
                        EA(0) = New TypedValue(LispDataType.Text, "Problem with value for argument 4 (color or Linetype)")
                        Dim EAR As ResultBuffer = New ResultBuffer(EA)
                        trans.Abort()
                        Return EAR
                    End If

                End If

                'Second argument - the layer name - check for text
                If ArgArr(1).TypeCode = LispDataType.Text Then
                    Dim LayerName As String = ArgArr(1).Value
                    ' The layer table and the record are opened for write, and the override change
                    ' on the record is saved only by the Commit below.
                    Dim laytable As LayerTable = trans.GetObject(acCurDb.LayerTableId, OpenMode.ForWrite, False)
                    Dim haslayer As Boolean = laytable.Has(LayerName)
                    If haslayer = False Then
                        trans.Abort()
                        Dim EA(0) As TypedValue
                        EA(0) = New TypedValue(LispDataType.Text, "Layer " & LayerName & " does not exist")
                        Dim EAR As ResultBuffer = New ResultBuffer(EA)
                        Return EAR
                    Else
                        Debug.Write("Changing Viewport overrides for testLayer ")

                        Dim laytableRec As LayerTableRecord = trans.GetObject(laytable(LayerName), OpenMode.ForWrite)
                        ' GetViewportOverrides returns the layer's override properties for the
                        ' viewport id taken from argument 1, and the values set on it below are
                        ' kept when the transaction commits.
                        Dim ovrd As LayerViewportProperties = laytableRec.GetViewportOverrides(entid)

                        If ColorSet = True Then
                            ' Index is interpreted as an AutoCAD Color Index through
                            ' ColorMethod.ByAci.
                            ovrd.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, Index)
                        End If
                        If LineTypeset = True Then
                            ovrd.LinetypeObjectId = linetypeid
                        End If

                        trans.Commit()
                        Dim EA(0) As TypedValue
                        ' The same message is returned whether a color, a linetype or both were
                        ' changed.
                        EA(0) = New TypedValue(LispDataType.Text, "Changed VP color override")
                        Dim EAR As ResultBuffer = New ResultBuffer(EA)
                        Return EAR
                    End If
                Else
                    trans.Abort()
                    Dim EA(0) As TypedValue
                    EA(0) = New TypedValue(LispDataType.Text, "Problem with 2nd agrument - need text for the layer name")
                    Dim EAR As ResultBuffer = New ResultBuffer(EA)
                    Return EAR
                End If
            Catch ex As System.Exception
                ' Exceptions go only to the debug output; the Using block then disposes any
                ' uncommitted transaction, and the function returns the original arguments.
                Debug.Write(ex.ToString)
            End Try
        End Using

        Return myLispArgs
    End Function

    ''' <summary>
    ''' LISP function ChangeVPScale takes a viewport ObjectId and an annotation scale name. It sets
    ''' the viewport's AnnotationScale to the first entry of the ACDB_ANNOTATIONSCALES context
    ''' collection whose Name equals that string. Example: (ChangeVPScale vp "1:50") assigns the
    ''' 1:50 scale when the drawing lists one by that name.
    ''' </summary>
    <LispFunction("ChangeVPScale")> _
    Public Shared Function changeVPScale(ByVal myLispArgs As ResultBuffer) As ResultBuffer
        'set the environment
        Dim acCurDb As Database = HostApplicationServices.WorkingDatabase
        Dim trans As Transaction = acCurDb.TransactionManager.StartTransaction
        Using trans
            Try
                Dim acCmdLn As Editor = acadApp.DocumentManager.MdiActiveDocument.Editor
                ' This check runs inside the Using block, so the transaction is disposed without a
                ' commit on this return.
                If myLispArgs Is Nothing Then
                    acCmdLn.WriteMessage("No Arguments passed in" & Chr(10))
                    Return myLispArgs
                End If

                Dim arrayLispArgs() As TypedValue
                arrayLispArgs = myLispArgs.AsArray()

                ' check type of first lisp argument
                Dim entId As ObjectId
                Dim ent As DBObject
                ' Only the first two elements are read.
                If arrayLispArgs(0).TypeCode = LispDataType.ObjectId Then ' object id passed in
                    ' get the entity
                    entId = arrayLispArgs(0).Value
                    ' The viewport is opened for write here because its AnnotationScale is
                    ' assigned below.
                    ent = trans.GetObject(entId, OpenMode.ForWrite)
                    'Check ent type
                    If TypeOf (ent) Is Viewport Then
                        Dim VP As Viewport = ent
                        'next get the 2nd string passed in - the scale name
                        If arrayLispArgs(1).TypeCode = LispDataType.Text Then
                            Dim ocm As ObjectContextManager = acCurDb.ObjectContextManager
                            ' When ocm is Nothing, or no context name matches, no Return is
                            ' reached. Execution leaves the Using block, the uncommitted
                            ' transaction is disposed, and the function returns Nothing.
                            If Not ocm Is Nothing Then
                                'here I lookup the object context collection
                                Dim occ As ObjectContextCollection = ocm.GetContextCollection("ACDB_ANNOTATIONSCALES")
                                If Not occ Is Nothing Then

                                    'here I set the scale
                                    For Each oc As ObjectContext In occ
                                        ' Compares each context name with the argument's Object
                                        ' value. On the first match the scale is set, committed
                                        ' and returned, so later entries are not visited.
                                        If oc.Name = arrayLispArgs(1).Value Then
                                            ' Prints the matched scale name with no trailing line
                                            ' feed.
                                            acCmdLn.WriteMessage(oc.Name.ToString)
                                            VP.AnnotationScale = oc

                                            trans.Commit()
                                            'I create a Result buffer to Return something
                                            ' to Lisp. to see the returned message , you would need to
                                            ' call the .net function from the Lisp prompt. 
                                            Dim myMonoTVArray(0) As TypedValue
                                            myMonoTVArray(0) = New TypedValue(LispDataType.Text, "Changed the Annotation scale of the ViewPort")
                                            Dim retRes As New ResultBuffer(myMonoTVArray)
                                            Return retRes
                                        End If
                                    Next
                                Else
                                    trans.Abort()
                                    Dim myMonoTVArray(0) As TypedValue
                                    myMonoTVArray(0) = New TypedValue(LispDataType.Text, "Problem getting scale collection")
                                    Dim retRes As New ResultBuffer(myMonoTVArray)
                                    Return retRes
                                End If
                            End If
                        Else
                            ' Returns without calling Abort, so the disposal at the end of Using
                            ' discards the uncommitted transaction.
                            Dim myTVArray(0) As TypedValue
                            myTVArray(0) = New TypedValue(LispDataType.Text, "second argument not text")
                            Dim retRes As New ResultBuffer(myTVArray)
                            Return retRes
                        End If
                    Else
                        Dim myMonoTVArray(0) As TypedValue
                        myMonoTVArray(0) = New TypedValue(LispDataType.Text, "Selected entity not A ViewPort")
                        Dim retRes As New ResultBuffer(myMonoTVArray)
                        trans.Abort()
                        Return retRes
                    End If
                Else
                    Dim myTVArray(0) As TypedValue
                    myTVArray(0) = New TypedValue(LispDataType.Text, "Argument passed in not an ObjectId")
                    Dim retRes As New ResultBuffer(myTVArray)
                    trans.Abort()
                    Return retRes
                End If
            Catch ex As System.Exception
                ' Exceptions are written to the debug output only; the function then ends without
                ' a Return and yields Nothing.
                Debug.Write(ex.ToString)
            End Try
        End Using
    End Function
End Class
