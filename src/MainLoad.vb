' Keeps track of the active AutoCAD drawing and writes drawing events to the debug output. When
' the extension loads, it takes the current document and subscribes to document activation and
' application double-click events; when it unloads, it removes those subscriptions. The shared
' pThisDrawing field is declared WithEvents, so the command and implied-selection handlers always
' follow whichever document it holds. Double clicks store the document name and location in shared
' fields, and each activation clears them.
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput

Public Class MainLoad

    Private Shared pDocManager As DocumentCollection = Nothing
    ''' <summary>
    ''' Because of WithEvents, assigning a document here moves the Handles subscriptions below to
    ''' it, and assigning Nothing detaches them.
    ''' </summary>
    Private Shared WithEvents pThisDrawing As Document = Nothing
    Private Shared pLastDblClick_DocumentName As String = ""
    Private Shared pLastDblClick_Coords As Point3d

    ''' <summary>
    ''' The stored double-click data is cleared before the checks, so even a null or inactive
    ''' document resets it.
    ''' </summary>
    Private Shared Sub DocActivated(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.DocumentCollectionEventArgs)
        pLastDblClick_DocumentName = ""
        pLastDblClick_Coords = Point3d.Origin

        If e.Document Is Nothing Then Return
        If Not e.Document.IsActive Then Return

        If Not setThisDrawing(e.Document) Then System.Diagnostics.Debug.Print("Error setting current document!")
    End Sub

    ''' <summary>
    ''' Clears the field first and then assigns it, so passing Nothing only detaches. The result is
    ''' False only if the assignment throws; Doc is never modified despite being ByRef.
    ''' </summary>
    Private Shared Function setThisDrawing(ByRef Doc As Document) As Boolean
        setThisDrawing = True

        'nicht aktuelle Zeichnung abklinken
        Try
            If Not pThisDrawing Is Nothing Then
                pThisDrawing = Nothing
            End If
        Catch Ex As System.Exception
        End Try

        'Zeichnung am Objekt referenzieren
        Try
            If Not Doc Is Nothing Then
                pThisDrawing = Doc
            End If
        Catch Ex As System.Exception
            setThisDrawing = False
        End Try
    End Function

    Private Shared Sub pAppDoubleClick_Started(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.BeginDoubleClickEventArgs)
        'sender wäre die Application
        If Not pThisDrawing Is Nothing Then
            ' For example, a document named A.dwg gives "A.dwg|SAVED:" followed by the database
            ' filename, which is empty for a drawing that has never been saved.
            pLastDblClick_DocumentName = pThisDrawing.Name & "|SAVED:" & pThisDrawing.Database.Filename
            pLastDblClick_Coords = e.Location
        Else
            pLastDblClick_DocumentName = "<Nothing>"
            pLastDblClick_Coords = Point3d.Origin
        End If

        System.Diagnostics.Debug.Print("pAppDoubleClick_Started: " & pLastDblClick_DocumentName)
    End Sub

    Private Shared Sub pAppCommandWillStart(ByVal sender As Object, ByVal e As Autodesk.AutoCAD.ApplicationServices.CommandEventArgs) Handles pThisDrawing.CommandWillStart
        'sender wäre hier das Document
        System.Diagnostics.Debug.Print("CommandWillStart: " & e.GlobalCommandName)
    End Sub

    Private Shared Sub pImpliedSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pThisDrawing.ImpliedSelectionChanged
        System.Diagnostics.Debug.Print("ImpliedSelectionChanged")
    End Sub

    ''' <summary>
    ''' AutoCAD calls Initialize when the assembly loads and Terminate when it unloads.
    ''' </summary>
    Public Class DocEvents_Initialize
        Implements IExtensionApplication


        Sub Initialize() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize

            Try
                'dockument event
                pDocManager = Application.DocumentManager
                With pDocManager
                    ' The drawing is set before the activation handler exists, so the document
                    ' already open at load time is tracked too.
                    setThisDrawing(.MdiActiveDocument)

                    AddHandler .DocumentBecameCurrent, AddressOf DocActivated
                End With

                AddHandler Application.BeginDoubleClick, AddressOf pAppDoubleClick_Started

            Catch ex As System.Exception
                MsgBox("Error initializing MilaTia", MsgBoxStyle.Critical, "MilaTia FEHLER")
                System.Diagnostics.Debug.Print("Error initializing MilaTia")
            End Try
        End Sub

        Sub Terminate() Implements Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate
            ' Resume Next lets each cleanup step run even if an earlier one fails.
            On Error Resume Next

            setThisDrawing(Nothing)

            If Not (pDocManager Is Nothing) Then
                RemoveHandler pDocManager.DocumentBecameCurrent, AddressOf DocActivated
            End If


            RemoveHandler Application.BeginDoubleClick, AddressOf pAppDoubleClick_Started
            On Error GoTo 0
        End Sub

    End Class

End Class
