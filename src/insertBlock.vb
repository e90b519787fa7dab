' Drags a block reference to a picked insertion point as an AutoCAD entity jig. Sampler publishes
' each cursor point in the module-wide ins_TOCKA and identifikator and keeps it for Update, which
' moves the block there so the preview follows the cursor.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Public Class insertBlock
    Inherits EntityJig

    Private lastmousePosition As Point3d = New Point3d

    Sub New(ByVal ent As Entity)
        MyBase.New(ent)
    End Sub

    ''' <summary>
    ''' The jigged entity is read back as a BlockReference, so the jig must be built around one.
    ''' </summary>
    Public Property jiggedBlockReference() As BlockReference
        Get
            Return MyBase.Entity
        End Get
        Set(ByVal value As BlockReference)
        End Set
    End Property

    Public Property currentPosition() As Point3d
        Get
            Return jiggedBlockReference.Position
        End Get
        Set(ByVal value As Point3d)
        End Set
    End Property

    Protected Overrides Function Sampler(prompts As JigPrompts) As SamplerStatus
        Dim jigPromptOptions = New JigPromptPointOptions("Tocka ubacaja :")
        jigPromptOptions.UserInputControls = (UserInputControls.Accept3dCoordinates)
        Dim jigPromptResults As PromptPointResult

        Dim newPosition As Point3d = New Point3d

        jigPromptResults = prompts.AcquirePoint(jigPromptOptions)
        ' Escape or any non-point input sets identifikator to 0 and ends the jig.
        If (jigPromptResults.Status <> PromptStatus.OK) Then
            identifikator = 0
            Return SamplerStatus.Cancel
        End If
        newPosition = jigPromptResults.Value

        ' Written before the tolerance test, so a sample that does not move the preview still
        ' updates ins_TOCKA.
        Module1.ins_TOCKA = newPosition

        ' Moves under 0.01 are ignored: from (10,10,0), a sample at (10.005,10,0) returns NoChange
        ' and Update is skipped.
        If newPosition.IsEqualTo(currentPosition, New Tolerance(0.01, 0.01)) Then
            Return SamplerStatus.NoChange
        Else
            'ucitana i ispitana pozicija ako je promejna pozicija, radi se Update
            lastmousePosition = newPosition
            ins_TOCKA = newPosition
            identifikator = 1
            Return SamplerStatus.OK
        End If
    End Function

    Protected Overrides Function Update() As Boolean
        jiggedBlockReference.Position = lastmousePosition
        Return True
    End Function
End Class
