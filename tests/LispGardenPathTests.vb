Imports Acad
Imports Autodesk.AutoCAD.EditorInput
Imports Xunit

''' <summary>Part 001 through the stand-in's command line.</summary>
Public Class LispGardenPathTests
    Private Const Plugin As String = "LispGardenPath.dll"

    <Fact>
    Public Sub Helloworld_PrintsAndReturnsItsArguments()
        ' Contains leaves the order of the two calls' output unchecked; nil is the result expected
        ' from the call with no arguments.
        Dim lines = Run(Plugin, "(Helloworld 1 ""two"" 3.5)", "(Helloworld)")
        Assert.Contains("Hello World from .NET function", lines)
        Assert.Contains("(1 ""two"" 3.5)", lines)
        Assert.Contains("nil", lines)
    End Sub

    <Fact>
    Public Sub GetArg_PrintsTheFirstArgument_OrThatThereIsNone()
        Dim lines = Run(Plugin, "(getArg ""abc"" 2)", "(getArg)")
        Assert.Contains("TypeCode of arg 0 = 5005", lines)
        Assert.Contains("Value of arg 0 = abc", lines)
        Assert.Contains("(""abc"" 2)", lines)
        ' Skip(4) relies on the first call printing exactly four lines before the second call's
        ' notice and nil.
        Assert.Equal({"No Arguments passed in", "nil"}, lines.Skip(4).Take(2))
    End Sub

    <Fact>
    Public Sub ChangeArgs_SumsNeighbours_AndCancelsWithTooFewArguments()
        ' 1 2 3 gives 1+2=3, 2+3=5 and 3+1=4, the last sum wrapping round to the first argument;
        ' fewer than three arguments print a cancel notice.
        Dim lines = Run(Plugin, "(changeArgs 1 2 3)", "(changeArgs 1 2)", "(changeArgs)")
        Assert.Equal({"Updated arguments in .NET function", "(3.0 5.0 4.0)",
                      "Not enough arguments cancel", "(1 2)",
                      "No arguments cancel", "nil"}, lines.Take(6))
    End Sub

    <Fact>
    Public Sub GetId_GivesThePickedEntity_OrNil()
        ' An empty answer, the answer FF, and a prompt left with no typed line at all are each
        ' expected to give nil.
        Dim lines = Run(Plugin, "(getId)", "7", "(getId)", "", "(getId)", "FF", "(getId)")
        Assert.Equal({"Select Entity", "<Entity name: 7>", "Select Entity", "nil", "Select Entity", "nil", "Select Entity", "nil"}, lines.Take(8))
    End Sub

    <Fact>
    Public Sub GetSelSet_HoldsBothPickedObjects_OrGivesNil()
        ' The ids print in the order picked, 7 then 8; lines(2) is the value echoed for the setq.
        Dim lines = Run(Plugin, "(setq ss (getSelSet))", "7 8", "(getSelSet)", "")
        Assert.Contains("Returning selection set", lines)
        Assert.StartsWith("<Selection set: ", lines(2))
        Dim picked = CType(CommandLine.Current.Symbols("ss"), SelectionSet).GetObjectIds()
        Assert.Equal({"(7)", "(8)"}, picked.Select(Function(id) id.ToString()))
        Assert.Equal("nil", lines(4))
    End Sub

    <Fact>
    Public Sub DNetGpath_GivesTheDefaults_OrNilOnCancel()
        ' Untouched fields give the defaults 3.0, 0.5, ActiveX and Light; Cancel gives nil even
        ' after a field was changed.
        Dim lines = RunAnswering(FillGardenPath(Nothing, {}, "bt_OK"), Plugin, "(dNetGpath)")
        Assert.Equal("(3.0 0.5 ""ActiveX"" ""Light"")", lines(0))
        lines = RunAnswering(FillGardenPath("2", {"rb_Oldstyle"}, "bt_Cancel"), Plugin, "(dNetGpath)")
        Assert.Equal("nil", lines(0))
    End Sub

    <Fact>
    Public Sub GetSym_PrintsEachElement_AndNothingForAnUnsetVariable()
        ' v holds the doubles 3, 5 and 4 (code 5001), printed between two dash lines; the unset
        ' symbol prints no block, so exactly two dash lines appear.
        Dim lines = Run(Plugin, "(setq v (changeArgs 1 2 3))", "GetSym", "v", "GetSym", "unset")
        Dim dashes = "-----------------------------"
        Dim start = Array.IndexOf(lines, dashes)
        Assert.Equal({dashes, "5001 -> 3", "5001 -> 5", "5001 -> 4", dashes}, lines.Skip(start).Take(5))
        Assert.Equal(2, lines.Count(Function(l) l = dashes))
    End Sub

    <Fact>
    Public Sub PutSym_SetsTheVariable_ThatGetSymReadsBack()
        ' PutSym sets w to the text dotNET, which both GetSym and the LISP getArg call read back.
        Dim lines = Run(Plugin, "PutSym", "w", "GetSym", "w", "(getArg w)")
        Assert.Contains("5005 -> dotNET", lines)
        Assert.Contains("Value of arg 0 = dotNET", lines)
    End Sub
End Class
