' A stand-in for AutoCAD: an in-memory drawing and a command line.

Public Module CommandLine
    Sub Main(args As String())
        Run(Assembly.LoadFrom(args(0)), Console.In, Console.Out)
    End Sub

    Public Sub Run(plugin As Assembly, input As IO.TextReader, output As IO.TextWriter)
        Dim commands = plugin.GetExportedTypes().SelectMany(Function(type) type.GetMethods()).
            Where(Function(method) method.IsDefined(GetType(CommandMethodAttribute))).
            ToDictionary(Function(method) method.GetCustomAttribute(Of CommandMethodAttribute)().GlobalName.ToUpperInvariant())
        Dim db As New Database
        Application.DocumentManager.MdiActiveDocument = New Document With {.Database = db, .Editor = New Editor With {.Input = input, .Output = output}}
        Dim line = input.ReadLine()
        Do Until line Is Nothing
            Dim words = line.ToUpperInvariant().Split(" "c, StringSplitOptions.RemoveEmptyEntries)
            Dim command As MethodInfo = Nothing
            If words.Length = 0 Then
            ElseIf words(0) = "CIRCLE" Then
                db.Add(New Circle With {.Center = New Point3d(CDbl(words(1)), CDbl(words(2)), 0), .Radius = CDbl(words(3))})
            ElseIf words(0) = "LIST" Then
                For Each entity In db.Objects.OfType(Of Entity)().Where(Function(e) Not e.Erased)
                    output.WriteLine($"{entity.ObjectId} {entity}")
                Next
            ElseIf commands.TryGetValue(words(0), command) Then
                command.Invoke(Activator.CreateInstance(command.DeclaringType), Nothing)
            Else
                output.WriteLine("Unknown command: " & words(0))
            End If
            line = input.ReadLine()
        Loop
    End Sub
End Module

Namespace Runtime
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly GlobalName As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Geometry
    Public Structure Point2d
        Public ReadOnly X, Y As Double
        Public Sub New(x As Double, y As Double)
            Me.X = x : Me.Y = y
        End Sub
    End Structure

    Public Structure Point3d
        Public ReadOnly X, Y, Z As Double
        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x : Me.Y = y : Me.Z = z
        End Sub
    End Structure
End Namespace

Namespace DatabaseServices
    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Structure ObjectId
        Friend Value As Integer
        Public Overrides Function ToString() As String
            Return "(" & Value & ")"
        End Function
    End Structure

    Public Class DBObject
        Public Property ObjectId As ObjectId
        Friend Erased As Boolean
        Public Sub [Erase](erasing As Boolean)
            Erased = erasing
        End Sub
    End Class

    Public Class Entity
        Inherits DBObject
    End Class

    Public Class Circle
        Inherits Entity
        Public Property Center As Point3d
        Public Property Radius As Double
        Public Overrides Function ToString() As String
            Return $"Circle ({Center.X},{Center.Y}) radius {Radius}"
        End Function
    End Class

    Public Class Polyline
        Inherits Entity
        Private ReadOnly Vertices As New List(Of (Point As Point2d, Bulge As Double))
        Public Sub AddVertexAt(index As Integer, point As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            Vertices.Insert(index, (point, bulge))
        End Sub
        Public Overrides Function ToString() As String
            Return "Polyline" & String.Concat(Vertices.Select(Function(v) $" ({v.Point.X},{v.Point.Y}) bulge {v.Bulge}"))
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Friend Database As Database
        Public Function AppendEntity(entity As Entity) As ObjectId
            Return Database.Add(entity)
        End Function
    End Class

    Public Class Database
        Friend ReadOnly Objects As New List(Of DBObject)
        Public ReadOnly Property BlockTableId As ObjectId = Add(New BlockTable)
        Public ReadOnly Property CurrentSpaceId As ObjectId = Add(New BlockTableRecord With {.Database = Me})
        Public ReadOnly Property TransactionManager As New TransactionManager With {.Database = Me}
        ' Objects are numbered 1, 2, 3... in the order they enter the drawing.
        Friend Function Add(obj As DBObject) As ObjectId
            Objects.Add(obj)
            obj.ObjectId = New ObjectId With {.Value = Objects.Count}
            Return obj.ObjectId
        End Function
    End Class

    Public Class TransactionManager
        Friend Database As Database
        Public Function StartTransaction() As Transaction
            Return New Transaction With {.Database = Database}
        End Function
    End Class

    ' Changes go straight into the drawing: there is no undo.
    Public Class Transaction
        Implements IDisposable
        Friend Database As Database
        ' Throws for an id that is not in the drawing.
        Public Function GetObject(id As ObjectId, mode As OpenMode, Optional openErased As Boolean = False) As DBObject
            Return Database.Objects(id.Value - 1)
        End Function
        ''' <summary>
        ''' In AutoCAD this hands a new object to the transaction. This stub does nothing here,
        ''' because AppendEntity has already put the object in the drawing.
        ''' </summary>
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
        End Sub
        Public Sub Commit()
        End Sub
        ''' <summary>
        ''' In AutoCAD, disposing a transaction that was not committed aborts its changes. Here
        ''' Dispose and Commit both do nothing.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace EditorInput
    Public Enum PromptStatus
        OK
        Cancel
    End Enum

    Public Class SelectedObject
        Public Property ObjectId As ObjectId
    End Class

    Public Class SelectionSet
        Inherits List(Of SelectedObject)
    End Class

    Public Class PromptSelectionResult
        Public Property Status As PromptStatus
        Public Property Value As SelectionSet
    End Class

    Public Class PromptEntityOptions
        Public ReadOnly Property Message As String
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptEntityResult
        Public Property Status As PromptStatus
        Public Property ObjectId As ObjectId
    End Class

    Public Class Editor
        Friend Input As IO.TextReader, Output As IO.TextWriter
        ' Reads ObjectId numbers; an empty line cancels.
        Private Function Prompt(message As String) As SelectionSet
            Output.WriteLine(message)
            Dim line = Input.ReadLine()
            If String.IsNullOrWhiteSpace(line) Then Return Nothing
            Dim selection As New SelectionSet
            selection.AddRange(From n In line.Split(" "c, StringSplitOptions.RemoveEmptyEntries)
                               Select New SelectedObject With {.ObjectId = New ObjectId With {.Value = CInt(n)}})
            Return selection
        End Function
        Public Function GetSelection() As PromptSelectionResult
            Dim selection = Prompt("Select objects:")
            Return New PromptSelectionResult With {.Status = If(selection Is Nothing, PromptStatus.Cancel, PromptStatus.OK), .Value = selection}
        End Function
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Dim selection = Prompt(options.Message)
            If selection Is Nothing Then Return New PromptEntityResult With {.Status = PromptStatus.Cancel}
            Return New PromptEntityResult With {.Status = PromptStatus.OK, .ObjectId = selection(0).ObjectId}
        End Function
        Public Sub WriteMessage(message As String)
            Output.WriteLine(message)
        End Sub
    End Class
End Namespace

Namespace ApplicationServices
    Public Class Application
        Public Shared ReadOnly Property DocumentManager As New DocumentCollection
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document
    End Class

    Public Class Document
        Public Property Database As Database
        Public Property Editor As Editor
    End Class
End Namespace
