Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry
Imports Xunit

' MainLoad's state is Shared: each test loads the plug-in on a fresh drawing A and unloads it after;
' the tests of one class run one after another.
Public Class MainLoadTests
    Implements IDisposable

    Private ReadOnly Output As New IO.StringWriter
    Private ReadOnly Listener As New TextWriterTraceListener(Output)
    Private ReadOnly Plugin As New MilaTia.MainLoad.DocEvents_Initialize
    Private ReadOnly Docs As DocumentCollection = Application.DocumentManager
    Private ReadOnly A As Document = Docs.Open("/drawings/A.dwg")

    Public Sub New()
        Trace.Listeners.Add(Listener)
        Plugin.Initialize()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Plugin.Terminate()
        Trace.Listeners.Remove(Listener)
    End Sub

    ''' <summary>
    ''' Splits the capture at line feeds and drops empty pieces, so a call with no arguments asserts
    ''' that nothing was printed.
    ''' </summary>
    Private Sub AssertPrinted(ParamArray lines As String())
        Assert.Equal(lines, Output.ToString().Split(New Char() {ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
    End Sub

    <Fact> Public Sub Load_HooksTheCurrentDrawing()
        A.StartCommand("LINE")
        AssertPrinted("CommandWillStart: LINE")
    End Sub

    <Fact> Public Sub Switch_MovesTheHookToTheNewCurrentDrawing()
        Dim B As Document = Docs.Open("/drawings/B.dwg")
        A.StartCommand("LINE")
        B.StartCommand("CIRCLE")
        AssertPrinted("CommandWillStart: CIRCLE")
    End Sub

    <Fact> Public Sub Switch_ToNoDrawing_KeepsTheHookedDrawing()
        ' With no drawing current, the hook stays on A, so A's command is still reported.
        Docs.MakeCurrent(Nothing)
        A.StartCommand("LINE")
        AssertPrinted("CommandWillStart: LINE")
    End Sub

    <Fact> Public Sub DoubleClick_ReportsTheHookedDrawing()
        Application.DoubleClick(New Point3d(1, 2, 3))
        AssertPrinted("pAppDoubleClick_Started: A.dwg|SAVED:/drawings/A.dwg")
    End Sub

    <Fact> Public Sub DoubleClick_WithNoDrawingHooked_ReportsNothingHooked()
        ' Reloads while no drawing is current, so the plug-in starts with nothing hooked; Dispose
        ' then calls Terminate a second time.
        Plugin.Terminate()
        Docs.MakeCurrent(Nothing)
        Plugin.Initialize()
        Application.DoubleClick(Point3d.Origin)
        AssertPrinted("pAppDoubleClick_Started: <Nothing>")
    End Sub

    <Fact> Public Sub SelectionChange_IsReportedForTheHookedDrawingOnly()
        Dim B As Document = Docs.Open("/drawings/B.dwg")
        ' Opening B made it current; switching back to A moves the hook back, so only A's
        ' selection change prints.
        Docs.MakeCurrent(A)
        B.ChangeSelection()
        A.ChangeSelection()
        AssertPrinted("ImpliedSelectionChanged")
    End Sub

    <Fact> Public Sub Unload_UnhooksAll()
        Plugin.Terminate()
        A.StartCommand("LINE")
        A.ChangeSelection()
        Application.DoubleClick(Point3d.Origin)
        ' Opening B raises DocumentBecameCurrent after the unload, and nothing may react to it.
        Docs.Open("/drawings/B.dwg").StartCommand("CIRCLE")
        AssertPrinted()
    End Sub
End Class
