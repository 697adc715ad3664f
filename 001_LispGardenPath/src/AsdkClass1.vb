Imports Microsoft.VisualBasic
Imports System
Imports System.Runtime.InteropServices


Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime

Imports acApp = Autodesk.AutoCAD.ApplicationServices.Application

Public Class AsdkClass1
    Implements IExtensionApplication

    ''' <summary>
    ''' This method is required by IExtensionApplication and must stay even while it is empty.
    ''' </summary>
    Sub initialize() Implements IExtensionApplication.Initialize

        '-------------------------------------------------------------------
        'We do NOT use these function(s) (used to define an .NET application 
        'to be LOADED) for now
        '-------------------------------------------------------------------
    End Sub

    Sub terminate() Implements IExtensionApplication.Terminate

        '--------------------------------------------------------------------------
        'We do NOT use these function(s) (used to define an .NET application 
        'to be UNLOADED) for now
        '--------------------------------------------------------------------------

    End Sub

    <LispFunction("Helloworld")> _
 Public Function dNetLispDemo01(ByVal myLispArgs As ResultBuffer) As ResultBuffer

        'Explicitly utilises the DocumentManager object & 
        'its MdiActiveDocument object's Editor Object
        Dim AsdkEd As Editor = _
Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor

        AsdkEd.WriteMessage("Hello World from .NET function" & vbLf)

        'Return any Lisp parameters passed into function as well
        Return myLispArgs

    End Function

    <LispFunction("getArg")> _
 Public Function dNetLispDemo02(ByVal myLispArgs As ResultBuffer) As ResultBuffer

        'Utilises the Application statement to maintain ASA compatibility
        Dim AsdkEd As Editor = acApp.DocumentManager.MdiActiveDocument.Editor

        ' With no arguments the buffer is Nothing, so it is returned before AsArray is reached.
        If myLispArgs Is Nothing Then
            AsdkEd.WriteMessage("No Arguments passed in" & vbLf)
            Return myLispArgs
        End If

        Dim asdkArray As Array
        asdkArray = myLispArgs.AsArray()

        Dim asdkValue As TypedValue

        ' Only the first argument is inspected, and the whole buffer is returned unchanged.
        asdkValue = CType(asdkArray.GetValue(0), TypedValue)

        AsdkEd.WriteMessage("TypeCode of arg 0 = " & asdkValue.TypeCode.ToString() & vbLf)
        AsdkEd.WriteMessage("Value of arg 0 = " & asdkValue.Value.ToString() & vbLf)

        Dim sLispArg As String
        sLispArg = CStr(asdkValue.Value)
        AsdkEd.WriteMessage("The argument value = " & sLispArg & vbLf)

        Return myLispArgs

    End Function

    <LispFunction("changeArgs")> _
    Public Function dNetLispDemo02a(ByVal myLispArgs As ResultBuffer) As ResultBuffer

        'Utilises the Application statement to maintain ASA compatibility
        Dim AsdkEd As Editor = acApp.DocumentManager.MdiActiveDocument.Editor

        If (myLispArgs Is Nothing) Then
            AsdkEd.WriteMessage("No arguments cancel" & vbLf)
            Return myLispArgs
        End If


        Dim asdkArray As Array
        asdkArray = myLispArgs.AsArray()

        Dim asdkValue As TypedValue

        ' At least three arguments are required, and anything after the third is ignored. Each
        ' result is the sum of one neighbouring pair, so (1 2 3) comes back as (3 5 4).
        If (asdkArray.Length > 2) Then

            asdkValue = CType(asdkArray.GetValue(0), TypedValue)

            'Here is another place where CDbl conversion is needed.
            Dim asdkValue1 As Double = CDbl(asdkValue.Value)


            asdkValue = CType(asdkArray.GetValue(1), TypedValue)
            'Same place
            Dim asdkValue2 As Double = CDbl(asdkValue.Value)

            asdkValue = CType(asdkArray.GetValue(2), TypedValue)
            'Same place
            Dim asdkValue3 As Double = CDbl(asdkValue.Value)

            Dim dRetVal1 As Double
            Dim dRetVal2 As Double
            Dim dRetVal3 As Double

            dRetVal1 = asdkValue1 + asdkValue2
            dRetVal2 = asdkValue2 + asdkValue3
            dRetVal3 = asdkValue3 + asdkValue1


            'Create a array of TypedValues
            'to update the passed in arguments
            Dim listArray(2) As TypedValue
            listArray(0) = New TypedValue(LispDataType.Double, dRetVal1)
            listArray(1) = New TypedValue(LispDataType.Double, dRetVal2)
            listArray(2) = New TypedValue(LispDataType.Double, dRetVal3)



            ' The original arguments are not modified. The caller receives a new three-element
            ' list of doubles.
            Dim myResultBuffer As New ResultBuffer(listArray)

            AsdkEd.WriteMessage("Updated arguments in .NET function" & vbLf)

            Return myResultBuffer
        Else

            AsdkEd.WriteMessage("Not enough arguments cancel" & vbLf)

            Return myLispArgs
        End If

    End Function

    <LispFunction("getId")> _
Public Function dNetLispDemo02b(ByVal myLispArgs As ResultBuffer) As ResultBuffer

        'Utilises the Application statement to maintain ASA compatibility

        Dim AsdkEd As Editor = acApp.DocumentManager.MdiActiveDocument.Editor

        Dim asdkID As ObjectId

        'Explicit call to PromptEntityOptions happen when you call
        'the overloaded constructor (starting with a String object
        '(Message prompt as a string) as it's 1st argument
        Dim asdkPEO As PromptEntityOptions = _
New PromptEntityOptions("Select Entity")

        Dim asdkPER As PromptEntityResult = _
AsdkEd.GetEntity(asdkPEO)

        ' Any outcome other than OK, including a cancel, gives the LISP caller a single nil
        ' instead of an entity name.
        If Not (asdkPER.Status = PromptStatus.OK) Then
            'Error so return a resultBuffer with a nil restype ONLY
            Dim listArray2(0) As TypedValue
            listArray2(0) = New TypedValue(LispDataType.Nil)
            Return New ResultBuffer(listArray2)
        Else

            asdkID = asdkPER.ObjectId


            Dim listArray(0) As TypedValue
            listArray(0) = New TypedValue(LispDataType.ObjectId, asdkID)

            Return New ResultBuffer(listArray)

        End If


    End Function

    <LispFunction("getSelSet")> _
     Public Function dNetLispDemo02c(ByVal myLispArgs As ResultBuffer) As ResultBuffer

        'Utilises the Application statement to maintain ASA compatibility
        Dim AsdkEd As Editor = acApp.DocumentManager.MdiActiveDocument.Editor

        'No explicit call to PromptSelectionOptions here as 
        'overloaded constructor is called to create the
        'PromptSelectionOptions object

        Dim asdkPSO As New PromptSelectionOptions()

        Dim asdkPSR As PromptSelectionResult = _
AsdkEd.GetSelection(asdkPSO)


        ' A cancelled or empty selection returns nil, so the caller can test the result before
        ' using it as a selection set.
        If Not (asdkPSR.Status = PromptStatus.OK) Then
            'Error so return a resultBuffer with a nil restype ONLY
            Dim listArray2(0) As TypedValue
            listArray2(0) = New TypedValue(LispDataType.Nil)
            Return New ResultBuffer(listArray2)
        Else

            Dim oSS As SelectionSet = asdkPSR.Value

            Dim listArray(0) As TypedValue
            listArray(0) = _
            New TypedValue(LispDataType.SelectionSet, oSS)

            AsdkEd.WriteMessage("Returning selection set" & vbLf)

            Return New ResultBuffer(listArray)

        End If


    End Function

    <LispFunction("dNetGpath")> _
Public Function VBNetFunction(ByVal myLispArgs As ResultBuffer) _
As ResultBuffer

        Dim oDiag As New GardenPath
        ' The dialog is modal, and bOK is read only after it closes.
        oDiag.ShowDialog()


        If oDiag.bOK Then

            Dim dTileRadius As Double = CDbl(oDiag.tb_RadiusOfTile.Text)
            Dim dSpacing As Double = CDbl(oDiag.tb_SpacingBetweenTiles.Text)
            Dim sMethod As String

            ' If neither ActiveX nor Entmake is checked, the method falls back to "Command".
            If oDiag.rb_ActiveX.Checked Then
                sMethod = "ActiveX"
            ElseIf oDiag.rb_Entmake.Checked Then
                sMethod = "Entmake"
            Else
                sMethod = "Command"
            End If

            Dim sDensity As String

            ' Any state other than Lightweight checked is reported as "Heavy".
            If oDiag.rb_Lightweight.Checked Then
                sDensity = "Light"
            Else
                sDensity = "Heavy"
            End If

            ' The LISP caller reads this list by position (radius, spacing, method, density), so
            ' the order must not change.
            Dim listArray(3) As TypedValue
            listArray(0) = New TypedValue(LispDataType.Double, dTileRadius)
            listArray(1) = New TypedValue(LispDataType.Double, dSpacing)
            listArray(2) = New TypedValue(LispDataType.Text, sMethod)
            listArray(3) = New TypedValue(LispDataType.Text, sDensity)

            Dim myResultBuffer As New ResultBuffer(listArray)

            oDiag.Dispose()
            Return myResultBuffer
        Else
            'Error so return a resultBuffer with a nil restype ONLY
            Dim listArray2(0) As TypedValue
            listArray2(0) = New TypedValue(LispDataType.Nil)
            oDiag.Dispose()
            Return New ResultBuffer(listArray2)
        End If

    End Function

    ''' <summary>
    ''' Native entry points are bound with Cdecl and Unicode strings. The variable's contents come
    ''' back through the out pointer, and the status comes back as the return value.
    ''' </summary>
    <DllImport("acad.exe", CharSet:=CharSet.Unicode, _
   CallingConvention:=CallingConvention.Cdecl, _
   EntryPoint:="acedGetSym")> _
    Public Shared Function acedGetSym( _
  ByVal args As String, _
  <Out()> ByRef result As IntPtr) As Int32
    End Function

    <DllImport("acad.exe", CharSet:=CharSet.Unicode, _
    CallingConvention:=CallingConvention.Cdecl, _
    EntryPoint:="acedPutSym")> _
    Public Shared Function acedPutSym( _
            ByVal args As String, _
            ByVal result As IntPtr) As Int32
    End Function

    ''' <summary>
    ''' Reads a LISP variable by name. A buffer is returned only when the call reports
    ''' PromptStatus.OK and hands back a non-null pointer; in every other case the result is
    ''' Nothing, so callers must check for Nothing before use.
    ''' </summary>
    Public Shared Function AcadGetSym( _
  ByVal varname As String, _
  ByRef stat As Integer) As ResultBuffer
        Dim rb As IntPtr = IntPtr.Zero
        stat = acedGetSym(varname, rb)
        If (stat = PromptStatus.OK AndAlso _
      rb <> IntPtr.Zero) Then
            ' Passing True gives the wrapper ownership of the unmanaged buffer, so that memory is
            ' released along with the returned ResultBuffer.
            Return CType( _
        DisposableWrapper.Create( _
          GetType(ResultBuffer), rb, True), ResultBuffer)
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Writes the buffer's unmanaged contents into the named LISP variable and returns the native
    ''' status unchanged.
    ''' </summary>
    Public Shared Function AcadPutSym( _
ByVal varname As String, _
ByVal rb As ResultBuffer) As Integer
        Return acedPutSym(varname, rb.UnmanagedObject)
    End Function

    <CommandMethod("GetSym")> _
    Public Shared Sub GetSym()
        ' Get the console
        Dim ed As Editor = acApp.DocumentManager. _
          MdiActiveDocument.Editor
        Dim stat As Integer = 0
        ' Get a lispy string
        Dim pr As PromptResult = ed.GetString(vbLf & _
      "Name of lisp-variable: ")
        ' Nothing is printed if the prompt is cancelled or the variable could not be read.
        If pr.Status = PromptStatus.OK Then
            ' Get the lisp variable as a ResultBuffer
            Dim rb As ResultBuffer = AcadGetSym(pr.StringResult, stat)
            If Not rb Is Nothing Then
                Dim sb As New System.Text.StringBuilder()
                sb.Append(vbLf & "-----------------------------")
                ' Loop through and print each value in a list
                For Each tv As TypedValue In rb
                    sb.AppendFormat(vbLf & "{0} -> {1}", tv.TypeCode, tv.Value.ToString())
                Next
                sb.Append(vbLf & "-----------------------------")
                ' Write out the contents of the buffer
                ed.WriteMessage(sb.ToString())
                rb.Dispose()
            End If
        End If
    End Sub

    <CommandMethod("PutSym")> _
    Public Shared Sub PutSym()
        ' Get the console
        Dim ed As Editor = acApp.DocumentManager. _
              MdiActiveDocument.Editor
        ' Get a lispy string
        Dim pr As PromptResult = ed.GetString(vbLf & _
          "Name of lisp-variable: ")
        ' The variable is written only after a name has been entered successfully, and the
        ' existing value is replaced by a one-element list.
        If pr.Status = PromptStatus.OK Then
            ' Create a list to be pushed into a lisp variable
            Dim rb As New ResultBuffer()
            With rb
                .Add(New TypedValue(LispDataType.Text, "dotNET"))
            End With
            ' Push list into lisp variable
            AcadPutSym(pr.StringResult, rb)
            rb.Dispose()
        End If
    End Sub

End Class
