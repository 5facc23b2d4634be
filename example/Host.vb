Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.Geometry

' Plays AutoCAD's part on the stand-in in stubs/: opens the drawings named on the command line, loads
' MilaTia, plays the user's actions read from standard input, one a line, and unloads MilaTia.
Module Host
    Private ReadOnly Drawings As New Dictionary(Of String, Document)

    Private Sub Open(path As String)
        Dim Doc As Document = Application.DocumentManager.Open(path)
        Drawings(Doc.Name) = Doc
    End Sub

    Sub Main(args As String())
        For Each path As String In args
            Open(path)
        Next
        Trace.Listeners.Add(New ConsoleTraceListener())
        Dim Plugin As New MilaTia.MainLoad.DocEvents_Initialize
        Plugin.Initialize()

        Dim Line As String = Console.ReadLine()
        Do Until Line Is Nothing
            Dim Words As String() = Line.Split(" "c)
            Dim Current As Document = Application.DocumentManager.MdiActiveDocument
            Select Case Words(0)
                Case "open" : Open(Words(1))
                Case "switch"
                    Dim Doc As Document = Nothing
                    Drawings.TryGetValue(Words(1), Doc)
                    Application.DocumentManager.MakeCurrent(Doc)
                Case "dblclick" : Application.DoubleClick(New Point3d(Val(Words(1)), Val(Words(2)), Val(Words(3))))
                Case "command" : Current?.StartCommand(Words(1))
                Case "select" : Current?.ChangeSelection()
            End Select
            Line = Console.ReadLine()
        Loop
        Plugin.Terminate()
    End Sub
End Module
