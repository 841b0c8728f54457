' Stand-in for AutoCAD's .NET API: only the members that the plug-in calls, working on one drawing
' held in memory, with the palette as a real WinForms window and the console as the command line.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.Runtime
    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Class Exception
        Inherits System.Exception
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
        Public Overrides Function ToString() As String
            Return $"({X},{Y},{Z})"
        End Function
    End Structure

    Public Structure Vector3d
        Public Shared ReadOnly ZAxis As New Vector3d(New Point3d(0, 0, 1))
        Private ReadOnly tip As Point3d
        Private Sub New(tip As Point3d)
            Me.tip = tip
        End Sub
        Public Overrides Function ToString() As String
            Return tip.ToString()
        End Function
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public NotInheritable Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class

    Public Class DocumentCollection
        ' The host starts with one open, new drawing.
        Public ReadOnly Property MdiActiveDocument As New Document
    End Class

    Public Class Document
        Friend Locks As Integer
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Editor As Editor
        Friend Sub New()
            Database = New Database(Me)
            Editor = New Editor(Me)
        End Sub
        Public Function LockDocument() As DocumentLock
            Locks += 1
            Return New DocumentLock(Me)
        End Function
    End Class

    Public Class DocumentLock
        Implements IDisposable
        Private ReadOnly document As Document
        Friend Sub New(document As Document)
            Me.document = document
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            document.Locks -= 1
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Class Editor
        Public ReadOnly Property Document As Document
        Friend Sub New(document As Document)
            Me.Document = document
        End Sub
        Public Sub WriteMessage(message As String)
            Console.WriteLine(message)
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Structure ObjectId
        Friend ReadOnly Target As DBObject
        Friend Sub New(target As DBObject)
            Me.Target = target
        End Sub
    End Structure

    Public Class DBObject
        Friend Owner As BlockTableRecord
    End Class

    Public Class Entity
        Inherits DBObject
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Friend ReadOnly Entities As New List(Of DBObject)
        ''' <summary>
        ''' Real AutoCAD throws unless this record was opened ForWrite before AppendEntity. This
        ''' stub appends without that check.
        ''' </summary>
        Public Function AppendEntity(entity As Entity) As ObjectId
            Entities.Add(entity)
            entity.Owner = Me
            Return New ObjectId(entity)
        End Function
    End Class

    Public Class Circle
        Inherits Entity
        Public ReadOnly Property Center As Point3d
        Public ReadOnly Property Normal As Vector3d
        Public ReadOnly Property Radius As Double
        Public Sub New(center As Point3d, normal As Vector3d, radius As Double)
            Me.Center = center : Me.Normal = normal : Me.Radius = radius
        End Sub
        Public Overrides Function ToString() As String
            Return $"Circle: center {Center}, normal {Normal}, radius {Radius}"
        End Function
    End Class

    Public Class Database
        Friend ReadOnly Document As Document
        Public ReadOnly Property TransactionManager As TransactionManager
        ' The model space of the new drawing.
        Public ReadOnly Property CurrentSpaceId As New ObjectId(New BlockTableRecord)
        Friend Sub New(document As Document)
            Me.Document = document
            TransactionManager = New TransactionManager(Me)
        End Sub
    End Class

    Public Class TransactionManager
        Private ReadOnly database As Database
        Friend Sub New(database As Database)
            Me.database = database
        End Sub
        Public Function StartTransaction() As Transaction
            Return New Transaction(database)
        End Function
    End Class

    Public Class Transaction
        Implements IDisposable
        Private ReadOnly database As Database
        Private ReadOnly added As New List(Of DBObject)
        Private committed As Boolean
        Friend Sub New(database As Database)
            Me.database = database
        End Sub
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            ' Real AutoCAD locks the document by itself while a command runs, so writes from a
            ' command need no LockDocument there. This stub locks only through LockDocument, so
            ' every ForWrite open without an open DocumentLock throws, even inside a command.
            If mode = OpenMode.ForWrite AndAlso database.Document.Locks = 0 Then
                Throw New Runtime.Exception("eLockViolation")
            End If
            Return id.Target
        End Function
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add Then added.Add(obj) Else added.Remove(obj)
        End Sub
        ' Stands in for the display too: each object that the transaction added is written on the
        ' command line.
        Public Sub Commit()
            committed = True
            For Each obj In added
                database.Document.Editor.WriteMessage(obj.ToString())
            Next
        End Sub
        ' Aborts what was not committed: the added objects leave their owners again.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Real AutoCAD undoes every change of an uncommitted transaction. This stub only
            ' removes the objects that were passed to AddNewlyCreatedDBObject with true, so an
            ' entity that was appended but not added stays in its owner.
            If committed Then Return
            For Each obj In added
                obj.Owner?.Entities.Remove(obj)
            Next
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Windows
    ' A real window titled with its Name, one tab per Add. Closing it only hides it.
    Public Class PaletteSet
        Private ReadOnly window As New Form
        Private ReadOnly tabs As New TabControl With {.Dock = DockStyle.Fill}
        Public Sub New(name As String)
            window.Controls.Add(tabs)
            Me.Name = name
            AddHandler window.FormClosing, AddressOf Closing
        End Sub
        Private Sub Closing(sender As Object, e As FormClosingEventArgs)
            If e.CloseReason = CloseReason.UserClosing Then
                e.Cancel = True
                window.Hide()
            End If
        End Sub
        Public Property Name As String
            Get
                Return window.Text
            End Get
            Set(value As String)
                window.Text = value
            End Set
        End Property
        Public Property Visible As Boolean
            Get
                Return window.Visible
            End Get
            Set(value As Boolean)
                window.Visible = value
            End Set
        End Property
        Public Sub Add(name As String, control As Control)
            Dim page As New TabPage(name)
            control.Dock = DockStyle.Fill
            page.Controls.Add(control)
            tabs.TabPages.Add(page)
        End Sub
        Public Shared Operator =(a As PaletteSet, b As PaletteSet) As Boolean
            Return a Is b
        End Operator
        Public Shared Operator <>(a As PaletteSet, b As PaletteSet) As Boolean
            Return a IsNot b
        End Operator
    End Class
End Namespace
