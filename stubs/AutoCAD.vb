' Stand-in for AutoCAD's managed API: AutoCAD is a CAD host that can't run here. It holds only what
' MilaTia uses, plus the host-side calls by which a caller plays AutoCAD and its user.
Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public Shared ReadOnly Origin As New Point3d(0, 0, 0)
        Public ReadOnly X, Y, Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.Runtime
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Class Database
        Public ReadOnly Filename As String

        Public Sub New(filename As String)
            Me.Filename = filename
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
        Public Shared ReadOnly DocumentManager As New DocumentCollection
        Public Shared Event BeginDoubleClick As EventHandler(Of BeginDoubleClickEventArgs)

        ''' <summary>Host side: the user double-clicks at a point.</summary>
        Public Shared Sub DoubleClick(location As Geometry.Point3d)
            RaiseEvent BeginDoubleClick(Nothing, New BeginDoubleClickEventArgs With {.Location = location})
        End Sub
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
        Public Event DocumentBecameCurrent As EventHandler(Of DocumentCollectionEventArgs)

        ''' <summary>Host side: opens a drawing file and makes it current.</summary>
        Public Function Open(path As String) As Document
            Open = New Document With {.Name = IO.Path.GetFileName(path), .Database = New DatabaseServices.Database(path)}
            MakeCurrent(Open)
        End Function

        ''' <summary>Host side: makes an open drawing, or none, current.</summary>
        Public Sub MakeCurrent(doc As Document)
            MdiActiveDocument = doc
            RaiseEvent DocumentBecameCurrent(Me, New DocumentCollectionEventArgs With {.Document = doc})
        End Sub
    End Class

    Public Class Document
        Public Property Name As String
        Public Property Database As DatabaseServices.Database
        Public Event CommandWillStart As EventHandler(Of CommandEventArgs)
        Public Event ImpliedSelectionChanged As EventHandler

        Public ReadOnly Property IsActive As Boolean
            Get
                Return Application.DocumentManager.MdiActiveDocument Is Me
            End Get
        End Property

        ''' <summary>Host side: the user starts a command in this drawing.</summary>
        Public Sub StartCommand(globalCommandName As String)
            RaiseEvent CommandWillStart(Me, New CommandEventArgs With {.GlobalCommandName = globalCommandName})
        End Sub

        ''' <summary>Host side: the user picks or drops objects in this drawing.</summary>
        Public Sub ChangeSelection()
            RaiseEvent ImpliedSelectionChanged(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class DocumentCollectionEventArgs
        Inherits EventArgs
        Public Property Document As Document
    End Class

    Public Class BeginDoubleClickEventArgs
        Inherits EventArgs
        Public Property Location As Geometry.Point3d
    End Class

    Public Class CommandEventArgs
        Inherits EventArgs
        Public Property GlobalCommandName As String
    End Class
End Namespace
