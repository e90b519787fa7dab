' Stand-in for the host's Autodesk.AutoCAD.DatabaseServices: an in-memory drawing database with a
' block table, entities, transactions that roll back what they added, draw order and attributes.
' Database.ReadDwgFile reads the stand-in's own sample format (see ReadDwgFile).
Imports System.IO
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.DatabaseServices

    Public Enum OpenMode
        ForRead
        ForWrite
    End Enum

    Public Structure ObjectId
        Public ReadOnly Database As Database
        Public ReadOnly Handle As Long
        Public Sub New(db As Database, handle As Long)
            Database = db : Me.Handle = handle
        End Sub
        Public Shared ReadOnly Property Null As ObjectId
            Get
                Return New ObjectId
            End Get
        End Property
        Public ReadOnly Property IsNull As Boolean
            Get
                Return Database Is Nothing
            End Get
        End Property
        ''' <summary>
        ''' The mode is ignored: the same live object comes back whether read or write is asked,
        ''' whereas AutoCAD opens it in that mode.
        ''' </summary>
        Public Function GetObject(mode As OpenMode) As DBObject
            Return Database.Objects(Handle)
        End Function
    End Structure

    Public Class ObjectIdCollection
        Inherits List(Of ObjectId)
    End Class

    Public Class DBObject
        Implements IDisposable
        Public Property ObjectId As ObjectId
        ''' <summary>
        ''' This is empty, like DowngradeOpen below, because objects here have no open state; in
        ''' AutoCAD these switch an open object between read and write.
        ''' </summary>
        Public Sub UpgradeOpen()
        End Sub
        Public Sub DowngradeOpen()
        End Sub
        ''' <summary>Closing an object leaves it in its database.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Public Shared Operator =(a As DBObject, b As DBObject) As Boolean
            Return Object.ReferenceEquals(a, b)
        End Operator
        Public Shared Operator <>(a As DBObject, b As DBObject) As Boolean
            Return Not Object.ReferenceEquals(a, b)
        End Operator
    End Class

    Public Class Entity
        Inherits DBObject
        Public Property ColorIndex As Integer = 256
        Public Property Visible As Boolean = True
        ''' <summary>
        ''' This is empty, so no layer, linetype or colour is taken from the database and ColorIndex
        ''' stays at 256, whereas AutoCAD applies the database's current settings.
        ''' </summary>
        Public Sub SetDatabaseDefaults(Optional db As Database = Nothing)
        End Sub
        ''' <summary>
        ''' Only the colour index is copied; AutoCAD also copies layer, linetype, line weight and
        ''' the other common entity properties.
        ''' </summary>
        Public Sub SetPropertiesFrom(ent As Entity)
            ColorIndex = ent.ColorIndex
        End Sub
        ''' <summary>
        ''' This does nothing for any entity that does not override it, so a Line, Polyline or Hatch
        ''' keeps its points when transformed, unlike AutoCAD, which transforms the geometry of
        ''' every entity.
        ''' </summary>
        Public Overridable Sub TransformBy(m As Matrix3d)
        End Sub
        Public Sub RecordGraphicsModified(setModified As Boolean)
        End Sub
        Friend Overridable Function Clone() As Entity
            Return CType(MemberwiseClone(), Entity)
        End Function
    End Class

    Public Class Line
        Inherits Entity
        Public Property StartPoint As Point3d
        Public Property EndPoint As Point3d
        Public Sub New(startPoint As Point3d, endPoint As Point3d)
            Me.StartPoint = startPoint : Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class Polyline
        Inherits Entity
        Private ReadOnly vertices As New List(Of Point2d)
        Public Property Closed As Boolean
        Public Property Elevation As Double
        Public ReadOnly Property NumberOfVertices As Integer
            Get
                Return vertices.Count
            End Get
        End Property
        ''' <summary>
        ''' Bulge and widths are dropped, so every segment is straight and of zero width;
        ''' SetStartWidthAt and SetEndWidthAt below are likewise empty, unlike AutoCAD, which stores
        ''' them per vertex.
        ''' </summary>
        Public Sub AddVertexAt(index As Integer, pt As Point2d, bulge As Double, startWidth As Double, endWidth As Double)
            vertices.Insert(index, pt)
        End Sub
        Public Function GetPoint2dAt(index As Integer) As Point2d
            Return vertices(index)
        End Function
        Public Sub SetStartWidthAt(index As Integer, width As Double)
        End Sub
        Public Sub SetEndWidthAt(index As Integer, width As Double)
        End Sub
    End Class

    ''' <summary>A filled outline; its area comes from the boundary points.</summary>
    Public Class Hatch
        Inherits Entity
        Friend Boundary As New List(Of Point2d)
        Public ReadOnly Property Area As Double
            Get
                Dim s As Double
                For i = 0 To Boundary.Count - 1
                    Dim a = Boundary(i), b = Boundary((i + 1) Mod Boundary.Count)
                    s += a.X * b.Y - b.X * a.Y
                Next
                Return Math.Abs(s) / 2
            End Get
        End Property
    End Class

    Public Class Polyline2d
        Inherits Entity
    End Class
    Public Class Polyline3d
        Inherits Entity
    End Class
    Public Class Circle
        Inherits Entity
    End Class
    Public Class Arc
        Inherits Entity
    End Class
    Public Class MText
        Inherits Entity
    End Class

    Public Enum TextHorizontalMode
        TextLeft
    End Enum
    Public Enum TextVerticalMode
        TextBase
    End Enum

    Public Class DBText
        Inherits Entity
        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property TextString As String = ""
        Public Property HorizontalMode As TextHorizontalMode
        Public Property VerticalMode As TextVerticalMode
        Public Property TextStyleId As ObjectId
        ''' <summary>
        ''' This is empty, so the position is not recomputed for the alignment modes as AutoCAD
        ''' does.
        ''' </summary>
        Public Sub AdjustAlignment(db As Database)
        End Sub
        Public Overrides Sub TransformBy(m As Matrix3d)
            Rotation = m.TurnAngle(Rotation)
            Position = Position.TransformBy(m)
        End Sub
    End Class

    Public Class AttributeDefinition
        Inherits DBText
        Public Property Tag As String = ""
        Public Property FieldLength As Integer
    End Class

    Public Class AttributeReference
        Inherits DBText
        Public Property Tag As String = ""
        Public Property FieldLength As Integer
        Public Sub SetAttributeFromBlock(def As AttributeDefinition, blockTransform As Matrix3d)
            Tag = def.Tag
            TextString = def.TextString
            Position = def.Position
            Rotation = def.Rotation
            TransformBy(blockTransform)
        End Sub
    End Class

    Public Class AttributeCollection
        Inherits List(Of ObjectId)
        Friend Owner As BlockReference
        Public Function AppendAttribute(att As AttributeReference) As ObjectId
            Dim id = Owner.ObjectId.Database.Add(att)
            Add(id)
            Return id
        End Function
    End Class

    Public Class BlockReference
        Inherits Entity
        Public Property Position As Point3d
        Public Property Rotation As Double
        Public Property ScaleFactors As New Scale3d(1, 1, 1)
        Public Property BlockTableRecord As ObjectId
        Public ReadOnly Property AttributeCollection As New AttributeCollection With {.Owner = Me}
        Public Sub New(position As Point3d, blockTableRecord As ObjectId)
            Me.Position = position : Me.BlockTableRecord = blockTableRecord
        End Sub
        Public ReadOnly Property BlockTransform As Matrix3d
            Get
                Return Matrix3d.Displacement(Position.GetAsVector()) * Matrix3d.Rotation(Rotation, Vector3d.ZAxis, Point3d.Origin) * Matrix3d.Scaling(ScaleFactors)
            End Get
        End Property
        ''' <summary>Moves and turns the reference with its attributes.</summary>
        Public Overrides Sub TransformBy(m As Matrix3d)
            Rotation = m.TurnAngle(Rotation)
            Position = Position.TransformBy(m)
            For Each id In AttributeCollection
                CType(id.GetObject(OpenMode.ForWrite), Entity).TransformBy(m)
            Next
        End Sub
    End Class

    Public Class DrawOrderTable
        Inherits DBObject
        ''' <summary>The block's entities from bottom to top.</summary>
        Public ReadOnly Order As New List(Of ObjectId)
        Public Sub MoveToTop(ids As ObjectIdCollection)
            For Each id In ids
                Order.Remove(id) : Order.Add(id)
            Next
        End Sub
        Public Sub MoveToBottom(ids As ObjectIdCollection)
            For Each id In ids
                Order.Remove(id) : Order.Insert(0, id)
            Next
        End Sub
    End Class

    Public Class BlockTableRecord
        Inherits DBObject
        Implements IEnumerable(Of ObjectId)
        Public Const ModelSpace As String = "*Model_Space"
        Public Property Name As String
        Friend ReadOnly Entities As New List(Of ObjectId)
        Public Property DrawOrderTableId As ObjectId
        Public Function AppendEntity(ent As Entity) As ObjectId
            Dim id = ObjectId.Database.Add(ent)
            Entities.Add(id)
            CType(DrawOrderTableId.GetObject(OpenMode.ForWrite), DrawOrderTable).Order.Add(id)
            Return id
        End Function
        Friend Sub Remove(id As ObjectId)
            Entities.Remove(id)
            CType(DrawOrderTableId.GetObject(OpenMode.ForWrite), DrawOrderTable).Order.Remove(id)
        End Sub
        Public Function GetEnumerator() As IEnumerator(Of ObjectId) Implements IEnumerable(Of ObjectId).GetEnumerator
            Return Entities.ToList().GetEnumerator()
        End Function
        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class BlockTable
        Inherits DBObject
        Friend ReadOnly Records As New List(Of ObjectId)
        Public Function Has(name As String) As Boolean
            Return Not Item(name).IsNull
        End Function
        ''' <summary>The record of that name (names compare without case), else ObjectId.Null.</summary>
        Default Public ReadOnly Property Item(name As String) As ObjectId
            Get
                ' A missing name yields ObjectId.Null here, whereas AutoCAD's symbol table indexer
                ' throws.
                Return Records.FirstOrDefault(Function(id) String.Equals(CType(id.GetObject(OpenMode.ForRead), BlockTableRecord).Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class Transaction
        Implements IDisposable
        Private ReadOnly manager As TransactionManager
        Friend ReadOnly Added As New List(Of DBObject)
        Private done As Boolean
        Friend Sub New(manager As TransactionManager)
            Me.manager = manager
        End Sub
        Public ReadOnly Property TransactionManager As TransactionManager
            Get
                Return manager
            End Get
        End Property
        Public Function GetObject(id As ObjectId, mode As OpenMode) As DBObject
            Return id.GetObject(mode)
        End Function
        Public Sub AddNewlyCreatedDBObject(obj As DBObject, add As Boolean)
            If add Then Added.Add(obj)
        End Sub
        ''' <summary>Keeps what was added; a nested transaction hands it to the outer one.</summary>
        Public Sub Commit()
            If done Then Return
            done = True
            manager.Ended(Me)
            If manager.Open.Count > 0 Then manager.Open.Peek().Added.AddRange(Added)
        End Sub
        ''' <summary>Ending without Commit takes back every object added in it.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only objects passed to AddNewlyCreatedDBObject are erased, and changes made to
            ' objects already in the database stay. Aborting an AutoCAD transaction undoes every
            ' change made in it.
            If done Then Return
            done = True
            manager.Ended(Me)
            For Each obj In Added
                manager.Database.Erase(obj.ObjectId)
            Next
        End Sub
    End Class

    Public Class TransactionManager
        Friend ReadOnly Database As Database
        Friend ReadOnly Open As New Stack(Of Transaction)
        Friend Sub New(db As Database)
            Database = db
        End Sub
        Public Function StartTransaction() As Transaction
            Dim tr As New Transaction(Me)
            Open.Push(tr)
            Return tr
        End Function
        Friend Sub Ended(tr As Transaction)
            If Open.Count > 0 AndAlso Open.Peek() Is tr Then Open.Pop()
        End Sub
        ''' <summary>
        ''' This is empty because there is no display here to refresh.
        ''' </summary>
        Public Sub QueueForGraphicsFlush()
        End Sub
    End Class

    Public Class HostApplicationServices
        Public Shared Property WorkingDatabase As Database
    End Class

    Public Class SymbolUtilityServices
        ''' <summary>The file name without folder and extension.</summary>
        Public Shared Function GetBlockNameFromInsertPathName(path As String) As String
            Return IO.Path.GetFileNameWithoutExtension(path.Replace("\", "/"))
        End Function
    End Class

    Public Class Database
        Implements IDisposable
        Public ReadOnly Objects As New Dictionary(Of Long, DBObject)
        Private nextHandle As Long = &H20
        Public ReadOnly Property TransactionManager As TransactionManager
        Public ReadOnly Property BlockTableId As ObjectId
        Public ReadOnly Property CurrentSpaceId As ObjectId

        Public Sub New(buildDefaultDrawing As Boolean, noDocument As Boolean)
            TransactionManager = New TransactionManager(Me)
            BlockTableId = Add(New BlockTable)
            CurrentSpaceId = NewRecord(BlockTableRecord.ModelSpace)
        End Sub

        Friend Function Add(obj As DBObject) As ObjectId
            obj.ObjectId = New ObjectId(Me, nextHandle)
            Objects(nextHandle) = obj
            nextHandle += 1
            Return obj.ObjectId
        End Function

        Friend Sub [Erase](id As ObjectId)
            Objects.Remove(id.Handle)
            For Each o In Objects.Values.OfType(Of BlockTableRecord)().ToList()
                If o.Entities.Contains(id) Then o.Remove(id)
            Next
            For Each br In Objects.Values.OfType(Of BlockReference)()
                br.AttributeCollection.Remove(id)
            Next
        End Sub

        Private Function NewRecord(name As String) As ObjectId
            Dim btr As New BlockTableRecord With {.Name = name}
            Dim id = Add(btr)
            btr.DrawOrderTableId = Add(New DrawOrderTable)
            CType(BlockTableId.GetObject(OpenMode.ForWrite), BlockTable).Records.Add(id)
            Return id
        End Function

        ''' <summary>
        ''' Copies the model space of source into a block definition of that name here, replacing
        ''' the contents of one that already has the name.
        ''' </summary>
        Public Function Insert(blockName As String, source As Database, preserveSourceDatabase As Boolean) As ObjectId
            Dim bt = CType(BlockTableId.GetObject(OpenMode.ForWrite), BlockTable)
            Dim id As ObjectId
            If bt.Has(blockName) Then
                id = bt(blockName)
                Dim btr = CType(id.GetObject(OpenMode.ForWrite), BlockTableRecord)
                For Each old In btr.ToList()
                    [Erase](old)
                Next
            Else
                id = NewRecord(blockName)
            End If
            Dim target = CType(id.GetObject(OpenMode.ForWrite), BlockTableRecord)
            For Each e In CType(source.CurrentSpaceId.GetObject(OpenMode.ForRead), BlockTableRecord)
                target.AppendEntity(CType(e.GetObject(OpenMode.ForRead), Entity).Clone())
            Next
            Return id
        End Function

        ''' <summary>
        ''' Reads the stand-in's drawing format: the header holds at byte 0x0D the address of the
        ''' preview section (a 16-byte sentinel, a 4-byte size of what follows it, that many bytes,
        ''' an end sentinel of 16 bytes); after it come the entities as text lines:
        ''' LINE x,y x,y | PLINE x,y x,y ... | HATCH colour x,y x,y ... | ATTDEF x,y TAG text
        ''' </summary>
        Public Sub ReadDwgFile(fileName As String, share As FileShare, allowCPConversion As Boolean, password As String)
            Dim data = File.ReadAllBytes(fileName)
            Dim address = BitConverter.ToInt32(data, &HD)
            Dim start = address + 16 + 4 + BitConverter.ToInt32(data, address + 16) + 16
            Dim space = CType(CurrentSpaceId.GetObject(OpenMode.ForWrite), BlockTableRecord)
            For Each line In Text.Encoding.UTF8.GetString(data, start, data.Length - start).Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim f = line.Trim().Split(" "c)
                Select Case f(0)
                    Case "LINE"
                        space.AppendEntity(New Line(ReadPoint(f(1)), ReadPoint(f(2))))
                    Case "PLINE"
                        Dim pl As New Polyline
                        For i = 1 To f.Length - 1
                            pl.AddVertexAt(i - 1, ReadPoint(f(i)).Convert2d(New Plane(Point3d.Origin, Vector3d.ZAxis)), 0, 0, 0)
                        Next
                        space.AppendEntity(pl)
                    Case "HATCH"
                        Dim h As New Hatch With {.ColorIndex = CInt(f(1))}
                        For i = 2 To f.Length - 1
                            h.Boundary.Add(ReadPoint(f(i)).Convert2d(New Plane(Point3d.Origin, Vector3d.ZAxis)))
                        Next
                        space.AppendEntity(h)
                    Case "ATTDEF"
                        space.AppendEntity(New AttributeDefinition With {.Position = ReadPoint(f(1)), .Tag = f(2), .TextString = String.Join(" ", f.Skip(3))})
                    Case Else
                        Throw New InvalidDataException("Unknown entity: " & line)
                End Select
            Next
        End Sub

        Private Shared Function ReadPoint(s As String) As Point3d
            Dim c = s.Split(","c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
            Return New Point3d(c(0), c(1), If(c.Length > 2, c(2), 0))
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
