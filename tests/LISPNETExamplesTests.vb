Imports Acad
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Xunit

''' <summary>Part 002 through the stand-in's command line.</summary>
Public Class LISPNETExamplesTests
    ''' <summary>
    ''' Host.Run looks for this file in the test run's base directory, so the plug-in must be copied
    ''' beside the test assembly.
    ''' </summary>
    Private Const Plugin As String = "LISPNETExamples.dll"

    <Fact>
    Public Sub Helloworld_PrintsAndReturnsItsArguments()
        Dim lines = Run(Plugin, "(Helloworld 1 ""two"")")
        ' Take(2) compares only the first two printed lines, so anything the command line prints
        ' after the echoed argument list does not affect the test.
        Assert.Equal({"Hello World from .NET function", "(1 ""two"")"}, lines.Take(2))
    End Sub

    <Fact>
    Public Sub GetArg_PrintsTheFirstArgument_OrThatThereIsNone()
        ' The second call has no arguments, so only the notice and nil are expected; 5005 is
        ' LispDataType.Text for the string abc.
        Dim lines = Run(Plugin, "(getArg ""abc"" 2)", "(getArg)")
        Assert.Equal({"TypeCode of argument = 5005", "Value of argument = abc", "(""abc"" 2)",
                      "No Arguments passed in", "nil"}, lines.Take(5))
    End Sub

    <Fact>
    Public Sub ChangeArgs_UsesTheUpdatedFirstSum_AndCancelsWithTooFewArguments()
        ' With 1 2 3, the expected 3.0 and 5.0 are 1+2 and 2+3, and 6.0 is 3 plus the already
        ' updated first value 3, unlike part 001 where the third becomes 4.0; two arguments come
        ' back unchanged, and none gives nil.
        Dim lines = Run(Plugin, "(changeArgs 1 2 3)", "(changeArgs 1 2)", "(changeArgs)")
        Assert.Equal({"Updated arguments in .NET function", "(3.0 5.0 6.0)",
                      "Not enough arguments", "(1 2)", "No arguments", "nil"}, lines.Take(6))
    End Sub

    <Fact>
    Public Sub GetId_GivesThePickedEntity_OrNil()
        ' Each typed line after a call answers its prompt: 8 picks entity 8, and an empty line
        ' gives nil.
        Dim lines = Run(Plugin, "(getId)", "8", "(getId)", "")
        Assert.Equal({"Select Entity", "<Entity name: 8>", "Select Entity", "nil"}, lines.Take(4))
    End Sub

    <Fact>
    Public Sub GetSelSet_HoldsBothPickedObjects_OrGivesNil()
        ' The setq keeps the set among the session's symbols, read back through
        ' CommandLine.Current after Run returns; the second answer, which includes 99, is expected
        ' to give nil.
        Dim lines = Run(Plugin, "(setq ss (getSelSet))", "8 7", "(getSelSet)", "7 99")
        Assert.Equal("Returning selection set", lines(1))
        Assert.Equal(2, CType(CommandLine.Current.Symbols("ss"), SelectionSet).GetObjectIds().Length)
        Assert.Equal("nil", lines(4))
    End Sub

    <Fact>
    Public Sub DNetGpath_ReadsTheChosenFields()
        ' Radius 2 with Oldstyle and Entmake is expected to give 2.0, Entmake and Heavy; leaving
        ' the radius untouched keeps 3.0, and without Oldstyle the last item is Light; Cancel
        ' gives nil whatever was set.
        Dim lines = RunAnswering(FillGardenPath("2", {"rb_Oldstyle", "rb_Entmake"}, "bt_OK"), Plugin, "(dNetGpath)")
        Assert.Equal("(2.0 0.5 ""Entmake"" ""Heavy"")", lines(0))
        lines = RunAnswering(FillGardenPath(Nothing, {"rb_Command"}, "bt_OK"), Plugin, "(dNetGpath)")
        Assert.Equal("(3.0 0.5 ""Command"" ""Light"")", lines(0))
        lines = RunAnswering(FillGardenPath(Nothing, {}, "bt_Cancel"), Plugin, "(dNetGpath)")
        Assert.Equal("nil", lines(0))
    End Sub

    <Fact>
    Public Sub GetSym_PrintsTheSymbolsValue_AndPutSymSetsIt()
        ' Each command prompts for a symbol name, which the following line answers; 5003 is
        ' LispDataType.Int16 for the 12, and after PutSym the same symbol reads back as text,
        ' 5005.
        Dim lines = Run(Plugin, "(setq s 12)", "GetSym", "s", "PutSym", "s", "GetSym", "s")
        Assert.Contains("5003 -> 12", lines)
        Assert.Contains("5005 -> myNETSymbol", lines)
        Assert.DoesNotContain(lines, Function(l) l.Contains("Error using acedPutSym"))
    End Sub

    <Fact>
    Public Sub TestInvoke_CallsMyFunction_OrFails()
        ' Before c:myFunction exists, the call ends in an error; the defun echoes the name, and
        ' the second call reaches getArg with b, printed as text 5005 with value 5.
        Dim lines = Run(Plugin, "(testInvoke 5)", "(defun c:myFunction (a b c) (getArg b))", "(testInvoke 5)", "(testInvoke)")
        Assert.Equal({"; error: Something wrong", "C:MYFUNCTION",
                      "TypeCode of argument = 5005", "Value of argument = 5", """called c:myFunction""",
                      "No Arguments passed in", "nil"}, lines.Take(7))
    End Sub

    <Fact>
    Public Sub TestInvokeCommand_RunsCH1BetweenTwoMessageBoxes()
        Dim said As New List(Of String)
        ' Typed without parentheses, testInvoke runs as a command; the answering timer closes each
        ' message box and records its text in the order the boxes opened.
        Dim lines = RunAnswering(Sub(box) said.Add(CloseMessageBox(box)), Plugin, "(defun C:CH1 () (Helloworld))", "testInvoke")
        Assert.Equal({"test1", "test2"}, said)
        Assert.Contains("Hello World from .NET function", lines)
    End Sub

    <Fact>
    Public Sub TestNoResBuf_ShowsItsArgument_AndGivesTheEntityBack()
        Dim said As New List(Of String)
        ' The answer 7 picks the entity for getId; the boxes show the argument's type name and
        ' then its contents, where 5006 is LispDataType.ObjectId.
        Dim lines = RunAnswering(Sub(box) said.Add(CloseMessageBox(box)), Plugin, "(testnoresbuf (getId))", "7")
        Assert.Equal("<Entity name: 7>", lines(1))
        Assert.Equal({GetType(ResultBuffer).FullName, "((5006,(7)))"}, said)
    End Sub

    <Fact>
    Public Sub ChangeVPSettings_SetsBothOverrides_AndNamesEachWrongInput()
        ' Entity 7 serves as the viewport and entity 2 as something that is not one; Skip(4) drops
        ' the prompt and result line of each getId, so the eleven calls line up with the eleven
        ' expected messages.
        Dim lines = Run(Plugin, "(setq vp (getId))", "7", "(setq lay (getId))", "2",
                        "(ChangeVPSettings vp ""0"" 1 ""Continuous"")",
                        "(ChangeVPSettings vp ""0"")", "(ChangeVPSettings vp ""0"" 1 2 3)",
                        "(ChangeVPSettings ""7"" ""0"" 1)", "(ChangeVPSettings lay ""0"" 1)",
                        "(ChangeVPSettings vp ""0"" 256)", "(ChangeVPSettings vp ""0"" ""Dashed"")",
                        "(ChangeVPSettings vp ""Walls"" 1)", "(ChangeVPSettings vp ""0"" 1.5)",
                        "(ChangeVPSettings vp ""0"" 1 2.5)", "(ChangeVPSettings vp 0 1)")
        Assert.Equal({"""Changed VP color override""",
                      """Need to pass 3 or 4 arguments to ChangeVPSettings""",
                      """Need to pass 3 or 4 arguments to ChangeVPSettings""",
                      """Problem with Argument 1 - Need ObjectID for viewport""",
                      """Selected entity not A ViewPort""",
                      """Color number for override needs to be less then 256""",
                      """Dashed linetype is unavailable""",
                      """Layer Walls does not exist""",
                      """Problem with value for argument 3 (color or Linetype)""",
                      """Problem with value for argument 4 (color or Linetype)""",
                      """Problem with 2nd agrument - need text for the layer name"""}, lines.Skip(4).Take(11))
        ' Only the first call succeeds, so layer 0 must still hold its overrides of color 1 and
        ' Continuous for the viewport after all the refused calls.
        Dim db = HostApplicationServices.WorkingDatabase
        Using tr = db.TransactionManager.StartTransaction()
            Dim layers As LayerTable = tr.GetObject(db.LayerTableId, OpenMode.ForRead)
            Dim linetypes As LinetypeTable = tr.GetObject(db.LinetypeTableId, OpenMode.ForRead)
            Dim layer As LayerTableRecord = tr.GetObject(layers("0"), OpenMode.ForRead)
            Dim viewportOverrides = layer.GetViewportOverrides(CommandLine.Current.Symbols("vp"))
            Assert.Equal(1S, viewportOverrides.Color.ColorIndex)
            Assert.Equal(linetypes("Continuous"), viewportOverrides.LinetypeObjectId)
        End Using
    End Sub

    <Fact>
    Public Sub ChangeVPScale_SetsAKnownScale_AndRefusesWrongInput()
        ' Here entity 8 is the viewport; the unknown scale 3:7 gives nil and must leave 1:2 in
        ' place, as the check on AnnotationScale below confirms.
        Dim lines = Run(Plugin, "(setq vp (getId))", "8", "(setq lay (getId))", "2",
                        "(ChangeVPScale vp ""1:2"")", "(ChangeVPScale vp ""3:7"")",
                        "(ChangeVPScale lay ""1:4"")", "(ChangeVPScale vp 2)", "(ChangeVPScale ""8"" ""1:4"")")
        ' The scale name and the returned message are expected on a single line.
        Assert.Equal({"1:2""Changed the Annotation scale of the ViewPort""", "nil",
                      """Selected entity not A ViewPort""", """second argument not text""",
                      """Argument passed in not an ObjectId"""}, lines.Skip(4).Take(5))
        Dim db = HostApplicationServices.WorkingDatabase
        Using tr = db.TransactionManager.StartTransaction()
            Dim vp As Viewport = tr.GetObject(CommandLine.Current.Symbols("vp"), OpenMode.ForRead)
            Assert.Equal("1:2", vp.AnnotationScale.Name)
        End Using
    End Sub
End Class
