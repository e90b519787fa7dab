' Stand-in for the host's Autodesk.AutoCAD.EditorInput: prompts answered from the host's command
' line (Editor.ReadLine, standard input by default): a point as x,y[,z], an entity by its handle
' (hexadecimal, as the host prints it); an empty line, Esc or the end of input cancels.
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        [Error]
        Cancel
        None
        OK
    End Enum

    <Flags>
    Public Enum UserInputControls
        Accept3dCoordinates = 128
    End Enum

    Public Enum SamplerStatus
        OK
        NoChange
        Cancel
    End Enum

    Public Class PromptResult
        Public Property Status As PromptStatus
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public Property Value As Point3d
    End Class

    Public Class PromptEntityResult
        Inherits PromptResult
        Public Property ObjectId As ObjectId
    End Class

    Public Class PromptPointOptions
        Public ReadOnly Message As String
        Public Property AllowNone As Boolean
        ''' <summary>
        ''' UseDashedLine, UseBasePoint and BasePoint are stored but GetPoint never reads them; in
        ''' AutoCAD they draw a rubber-band line from the base point.
        ''' </summary>
        Public Property UseDashedLine As Boolean
        Public Property UseBasePoint As Boolean
        Public Property BasePoint As Point3d
        Public Sub New(message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class JigPromptPointOptions
        Inherits PromptPointOptions
        Public Property UserInputControls As UserInputControls
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Public ReadOnly Message As String
        Friend RejectMessage As String = ""
        Friend ReadOnly Allowed As New List(Of Type)
        Friend ExactMatch As Boolean
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            Allowed.Add(type)
            ' Each call replaces ExactMatch, so the last call's flag applies to every allowed
            ' class, whereas AutoCAD keeps the flag per class.
            Me.ExactMatch = exactMatch
        End Sub
    End Class

    Public Class JigPrompts
        Private ReadOnly ed As Editor
        Friend Sub New(ed As Editor)
            Me.ed = ed
        End Sub
        Public Function AcquirePoint(options As JigPromptPointOptions) As PromptPointResult
            Return ed.GetPoint(options)
        End Function
    End Class

    Public MustInherit Class EntityJig
        Private ReadOnly jigged As Entity
        Protected Sub New(ent As Entity)
            jigged = ent
        End Sub
        Protected ReadOnly Property Entity As Entity
            Get
                Return jigged
            End Get
        End Property
        Protected Friend MustOverride Function Sampler(prompts As JigPrompts) As SamplerStatus
        Protected Friend MustOverride Function Update() As Boolean
    End Class

    Public Class Editor
        ''' <summary>Where prompts read their answer; Nothing means the end of input.</summary>
        Public Shared ReadLine As Func(Of String) = AddressOf Console.ReadLine
        Private ReadOnly db As Database
        Public Property CurrentUserCoordinateSystem As Matrix3d = Matrix3d.Identity

        Friend Sub New(db As Database)
            Me.db = db
        End Sub

        Public Sub WriteMessage(message As String)
            Console.Write(message)
        End Sub

        ''' <summary>The answer line, or Nothing after Esc or the end of input.</summary>
        Private Function Ask(message As String) As String
            Console.Write(message.TrimStart(ChrW(10)) & " ")
            Dim line = ReadLine()
            If line Is Nothing OrElse line.Trim().ToUpperInvariant() = "ESC" Then Return Nothing
            Return line.Trim()
        End Function

        Public Function GetPoint(message As String) As PromptPointResult
            Return GetPoint(New PromptPointOptions(message))
        End Function

        Public Function GetPoint(options As PromptPointOptions) As PromptPointResult
            Do
                Dim line = Ask(options.Message)
                If line Is Nothing Then Return New PromptPointResult With {.Status = PromptStatus.Cancel}
                If line = "" Then Return New PromptPointResult With {.Status = If(options.AllowNone, PromptStatus.None, PromptStatus.Cancel)}
                Dim c = line.Split(","c).Select(Function(v) Double.Parse(v, CultureInfo.InvariantCulture)).ToArray()
                If c.Length >= 2 Then Return New PromptPointResult With {.Status = PromptStatus.OK, .Value = New Point3d(c(0), c(1), If(c.Length > 2, c(2), 0))}
                WriteMessage("Point: x,y[,z]" & vbLf)
            Loop
        End Function

        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Do
                Dim line = Ask(options.Message)
                If String.IsNullOrEmpty(line) Then Return New PromptEntityResult With {.Status = PromptStatus.Cancel}
                Dim handle As Long
                Dim obj As DBObject = Nothing
                If Long.TryParse(line, NumberStyles.HexNumber, CultureInfo.InvariantCulture, handle) AndAlso db.Objects.TryGetValue(handle, obj) AndAlso
                    TypeOf obj Is Entity AndAlso (options.Allowed.Count = 0 OrElse options.Allowed.Any(Function(t) If(options.ExactMatch, obj.GetType() Is t, t.IsInstanceOfType(obj)))) Then
                    Return New PromptEntityResult With {.Status = PromptStatus.OK, .ObjectId = obj.ObjectId}
                End If
                WriteMessage(options.RejectMessage)
            Loop
        End Function

        ''' <summary>Samples the jig once a prompt answer; Update runs after a sample that moved it.</summary>
        Public Function Drag(jig As EntityJig) As PromptResult
            ' Only one sample is taken; AutoCAD keeps sampling as the cursor moves until the user
            ' picks or cancels.
            Select Case jig.Sampler(New JigPrompts(Me))
                Case SamplerStatus.Cancel
                    Return New PromptResult With {.Status = PromptStatus.Cancel}
                Case SamplerStatus.OK
                    jig.Update()
            End Select
            Return New PromptResult With {.Status = PromptStatus.OK}
        End Function

        ''' <summary>
        ''' This is empty, as is Regen, so nothing is drawn or regenerated, unlike AutoCAD.
        ''' </summary>
        Public Sub DrawVector(from As Point3d, [to] As Point3d, color As Integer, drawHighlighted As Boolean)
        End Sub

        Public Sub Regen()
        End Sub
    End Class
End Namespace
