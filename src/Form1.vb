' Loads a comma-separated list of sign rows into ListView1, then lets the user pick an axis
' polyline and, for each row, finds the segment holding its chainage, draws a line from the axis
' out to an offset point and inserts the matching block there. Button5 fills the list; Button2
' reads the rows back as text, together with NumericUpDown1 (start chainage) and NumericUpDown2
' (offset), so a file must be loaded before drawing. Every placement goes through crtaj_blok_1,
' which looks up a drawing file path in mypalleteWD.ListBox1, brings the definition into the
' drawing if needed and copies its attributes. Button1 builds an axis polyline from picked points,
' and mjenjaj_draworder and Insert_blok_konverzija are separate helpers for block contents and
' whole-file insertion.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.ApplicationServices.Core

Public Class Form1
    ''' <summary>
    ''' Collapses runs of spaces by replacing runs of eight, then seven, and so on down to two with
    ''' a single space, so each pass shrinks what earlier passes left; for example ten spaces become
    ''' three after the eight-space pass and one after the three-space pass, and nine become two,
    ''' then one. Tabs and other whitespace are left as they are.
    ''' </summary>
    Public Function brisi_visak_razmaka(str_string As String) As String
        str_string = str_string.Replace("        ", " ")
        str_string = str_string.Replace("       ", " ")
        str_string = str_string.Replace("      ", " ")
        str_string = str_string.Replace("     ", " ")
        str_string = str_string.Replace("    ", " ")
        str_string = str_string.Replace("   ", " ")
        str_string = str_string.Replace("  ", " ")
        Return str_string
    End Function

    ''' <summary>
    ''' Replaces the list with the chosen file's rows: each line containing a comma becomes an item
    ''' whose text is field 0 (chainage) and whose sub-items are fields 1 to 3 (sign name, side,
    ''' facing), after space collapsing and leading-dot repair.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Runtime errors in this handler are not raised; execution resumes at the statement after
        ' the failing one rather than leaving the handler.
        On Error Resume Next


        OpenFileDialog1.FileName = ""
        OpenFileDialog1.DefaultExt = ".csv"
        OpenFileDialog1.Filter = "CSV Files (*.csv*)|*.csv"
        ' Several files may be selected, but only FileName, which holds the first selected file,
        ' is read below.
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.RestoreDirectory = True

        Dim DNevent As DialogResult = OpenFileDialog1.ShowDialog

        Select Case DNevent


            Case Windows.Forms.DialogResult.OK
                ' The list is cleared only after the dialog returns OK, so cancelling keeps the
                ' rows already loaded.
                ListView1.Items.Clear()

                Dim TextLine As String

                Dim objReader As New System.IO.StreamReader(OpenFileDialog1.FileName)
                ' A file that cannot be opened, e.g. one locked by another program, leaves the
                ' reader unset and the list empty.
                If objReader Is Nothing Then Exit Sub
                ' Peek returns -1 at the end of the stream, so reading continues through the last
                ' line, including one without a trailing line break.
                Do While objReader.Peek() >= 0
                    TextLine = objReader.ReadLine()

                    ' Spaces are collapsed before splitting, so a field written as several spaces
                    ' then '.5' keeps one leading space, and that space stops the leading-dot
                    ' checks below from matching it.
                    TextLine = brisi_visak_razmaka(TextLine)

                    ' Lines with no comma at all, such as blank lines, produce no item.
                    If InStr(1, TextLine, ",") = 0 Then
                        Continue Do
                    End If

                    ' Splits on every comma with no quoting rules, so a comma inside a sign name
                    ' would shift the later fields; fields missing at the end read as empty.
                    Dim polja As String() = (TextLine & ",,,").Split(New Char() {","c})

                    Dim lvitem As ListViewItem

                    ' The item is added before fields 1 to 3 are touched; Button2 later converts
                    ' this text to Double.
                    lvitem = ListView1.Items.Add(polja(0))

                    ' A field starting with a dot gets a leading zero and loses all its spaces,
                    ' e.g. '.5' becomes '0.5'; a field not starting with a dot keeps its spaces.
                    If Strings.Left(polja(1).ToString(), 1) = "." Then
                        polja(1) = "0" & polja(1)
                        polja(1) = polja(1).Replace(" ", "")
                    End If
                    ' A field starting with '-.' gets a zero after the minus: the first character,
                    ' then '0', then all but the first character, so '-.25' becomes '-0.25'.
                    If Strings.Left(polja(1).ToString(), 2) = "-." Then
                        polja(1) = Strings.Left(polja(1).ToString(), 1) & "0" & Strings.Right(polja(1), polja(1).Length - 1)
                        polja(1) = polja(1).Replace(" ", "")
                    End If

                    ' Same repair for field 2, the side text that Button2 compares with 'Lijevo'
                    ' and 'Desno'.
                    If Strings.Left(polja(2).ToString(), 1) = "." Then
                        polja(2) = "0" & polja(2)
                        polja(2) = polja(2).Replace(" ", "")
                    End If
                    If Strings.Left(polja(2).ToString(), 2) = "-." Then
                        polja(2) = Strings.Left(polja(2).ToString(), 1) & "0" & Strings.Right(polja(2), polja(2).Length - 1)
                        polja(2) = polja(2).Replace(" ", "")
                    End If

                    ' Same repair for field 3, the facing text that Button2 compares with 'U
                    ' smjeru', 'Suprotno' and 'Prikljucak'; those values keep their inner space
                    ' because the repair runs only on a leading dot.
                    If Strings.Left(polja(3).ToString(), 1) = "." Then
                        polja(3) = "0" & polja(3)
                        polja(3) = polja(3).Replace(" ", "")
                    End If
                    If Strings.Left(polja(3).ToString(), 2) = "-." Then
                        polja(3) = Strings.Left(polja(3).ToString(), 1) & "0" & Strings.Right(polja(3), polja(3).Length - 1)
                        polja(3) = polja(3).Replace(" ", "")
                    End If

                    ' Sub-item order must match what Button2 reads: index 1 sign name, 2 side, 3
                    ' facing.
                    lvitem.SubItems.Add(polja(1))
                    lvitem.SubItems.Add(polja(2))
                    lvitem.SubItems.Add(polja(3))

                Loop

                objReader.Close()


            Case Else

        End Select

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub


    ''' <summary>
    ''' Builds an open polyline through points the user picks, hiding the form so the drawing can
    ''' take input and showing it again afterwards whether or not the polyline was created.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        Me.Hide()
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim con As Editor = doc.Editor
        Dim dbData As Database = HostApplicationServices.WorkingDatabase

        Dim polyID As ObjectId = ObjectId.Null

        ' The lock lets the form write to the drawing; when the Using ends the transaction is
        ' disposed, which discards its changes unless Commit was reached.
        Using tr As DocumentLock = doc.LockDocument(), ts As Transaction = dbData.TransactionManager.StartTransaction()

            Try

                Dim acBlkTblRec As BlockTableRecord = TryCast(ts.GetObject(dbData.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)

                ' Picked points are turned into 2D coordinates of this XY plane at the origin; the
                ' polyline's height comes only from Elevation below.
                Dim planecoll As New Plane(Point3d.Origin, Vector3d.ZAxis)

                Dim pt3DtoPoly2D As New Point3dCollection

                Dim objPolyline As New Polyline

                objPolyline.SetDatabaseDefaults(dbData)

                ' Any reply to this first prompt other than a point, such as Esc, builds nothing.
                Dim prviRes As PromptPointResult = con.GetPoint("" & vbLf & "Oznaci prvu tocku: ")
                If prviRes.Status <> PromptStatus.OK Then Exit Try
                Dim currentPoint3d As Point3d = prviRes.Value
                pt3DtoPoly2D.Add(currentPoint3d)

                Do
                    ' Each later prompt draws a dashed rubber band from the last accepted point
                    ' and accepts Enter as an empty reply.
                    Dim ptoption As New PromptPointOptions("" & vbLf & "Oznaci tocku (ili pritisni ""Enter"" za izlaz): ")
                    ptoption.AllowNone = True
                    ptoption.UseDashedLine = True
                    ptoption.UseBasePoint = True
                    ptoption.BasePoint = currentPoint3d

                    Dim ptRes As PromptPointResult = con.GetPoint(ptoption)
                    ' Not binds looser than '=', so the loop ends on any status other than OK,
                    ' which covers Enter (None) and Esc (Cancel).
                    If Not ptRes.Status = PromptStatus.OK Or ptRes.Status = PromptStatus.None Then
                        Exit Do
                    End If
                    Dim nextPoint3d As Point3d = ptRes.Value

                    pt3DtoPoly2D.Add(nextPoint3d)
                    ' Only a temporary highlighted vector with colour index 1 is shown on screen;
                    ' nothing is saved until the polyline is built after the loop.
                    con.DrawVector(currentPoint3d, nextPoint3d, 1, True)
                    currentPoint3d = nextPoint3d
                Loop

                Dim mit As Integer = 0

                ' One vertex per picked point in pick order, each segment straight (bulge 0) with
                ' constant width 0.1.
                For mit = 0 To pt3DtoPoly2D.Count - 1

                    objPolyline.AddVertexAt(mit, pt3DtoPoly2D(mit).Convert2d(planecoll), 0, 0, 0)
                    objPolyline.SetStartWidthAt(mit, 0.1)
                    objPolyline.SetEndWidthAt(mit, 0.1)
                Next


                objPolyline.Closed = False 'korekcija Warnings

                ' Elevation is the start-chainage field times 0.01, e.g. 100 gives an elevation of
                ' 1.0.
                objPolyline.Elevation = CType(NumericUpDown1.Value, Double) * 0.01
                ' The entity must be appended to the space before the transaction is told about
                ' it, and both before Commit.
                polyID = acBlkTblRec.AppendEntity(objPolyline)

                ts.AddNewlyCreatedDBObject(objPolyline, True)
                ts.Commit()

            Catch ex As Exception


                con.WriteMessage(vbLf & ex.Message)
            End Try


        End Using ' just to DISPOSE 


        ' Reached even after an exception, because the Catch only reports it.
        Me.Show()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Places one leader line and one sign block per list row along a polyline the user selects,
    ''' then closes the form.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        ' Hidden so the user can select in the drawing.
        Me.Hide()

        ' Get the current document and database
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Dim bt As BlockTable


        ' Build a prompt to select an entity
        Dim peo As PromptEntityOptions =
          New PromptEntityOptions(vbLf & "Oznacite objekat:")

        ' Restrict selection to polylines only
        Dim ed As Editor = doc.Editor
        peo.SetRejectMessage("Niste oznacili dobar objekat:" & vbCrLf)
        ' Only lightweight Polyline objects are accepted, as an exact class match because of True;
        ' 2D and 3D polylines are rejected with the message above.
        peo.AddAllowedClass(GetType(Polyline), True)

        ' Ask the user to select an entity
        Dim ent As Object = ed.GetEntity(peo)

        ' If everything's ok, start a transaction
        Select Case ent.status
            ' ent is declared Object, so status, objectid and getobject are resolved by late
            ' binding at run time.
            Case PromptStatus.OK
                ' crtaj_blok_1 starts its own transactions from the document's manager while this
                ' one is open, so they nest inside it and only become permanent when this one
                ' commits.
                Using tr As Transaction = db.TransactionManager.StartTransaction()

                    Dim objPolyline As Polyline


                    bt = CType(tr.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)
                    ' Open the selected entity as a Polyline
                    Dim oLine As Entity

                    ' ObjectId.GetObject opens the entity in the top transaction, which is tr
                    ' here.
                    oLine = ent.objectid.getobject(OpenMode.ForWrite)

                    If TypeOf oLine Is Polyline Then

                        objPolyline = oLine

                        ' With n vertices there are n-1 segments; lengths below are straight
                        ' distances between vertices, so bulges are not followed and a closing
                        ' segment is not walked.
                        Dim BrojVertexPline As Integer = objPolyline.NumberOfVertices

                        Dim mBrojac As Integer = 0

                        For iitems As Integer = 0 To ListView1.Items.Count - 1

                            mBrojac = 0

                            ' Target distance from the start of the axis: row chainage minus the
                            ' start-chainage field, e.g. 350 with start 100 gives 250. The text
                            ' conversion uses the current culture's decimal separator.
                            Dim duzina1 As Double = CType(ListView1.Items(iitems).SubItems(0).Text, Double) - CType(NumericUpDown1.Value, Double)

                            pt1_Global = New Point2d(0.0, 0.0)
                            pt2_Global = New Point2d(0.0, 0.0)
                            Dim NjenaDuzina As Double = 0.0
                            Dim id As Double = 0.0
                            Dim id2 As Double = 0.0
                            Dim djid As Double = 0.0
                            Dim djid2 As Double = 0.0
                            ' Reset for every row, as are mOffset and the running totals above.
                            Dim ostatak2 As Double = 0.0

                            Dim mOffset As Double = CType(NumericUpDown2.Value, Double)

                            ' Walks the segments in vertex order until mBrojac marks the row as
                            ' placed; later iterations then do nothing.
                            For segment As Integer = 1 To BrojVertexPline - 1
                                '--------------------------------------------------------------------------------------
                                If mBrojac = 0 Then

                                    pt1_Global = objPolyline.GetPoint2dAt(segment - 1) 'pline_start
                                    pt2_Global = objPolyline.GetPoint2dAt(segment) 'pline_end

                                    Dim kvadrat_dx As Double
                                    kvadrat_dx = Math.Pow((pt1_Global.X - pt2_Global.X), 2)
                                    Dim kvadrat_dy As Double
                                    kvadrat_dy = Math.Pow((pt1_Global.Y - pt2_Global.Y), 2)

                                    Dim duzina_segmenta As Double

                                    duzina_segmenta = Math.Sqrt(kvadrat_dx + kvadrat_dy)

                                    ' Each segment length is rounded to two decimals before
                                    ' summing, so the running total can differ from the true
                                    ' length by up to 0.005 per segment.
                                    NjenaDuzina = Math.Round(duzina_segmenta, 2)

                                    ' djid keeps the distance at this segment's start, id the
                                    ' distance at its end.
                                    djid = id
                                    id = id + NjenaDuzina

                                    ' The first segment whose end reaches the target holds the
                                    ' sign; with segments 120 and 200 long and target 250, 250 >
                                    ' 120, then 250 <= 320, so the second segment is used. A
                                    ' target past the total length matches no segment and the row
                                    ' draws nothing; a negative target matches the first segment.
                                    If duzina1 <= id Then
                                        Dim pozicija As New Point3d(pt1_Global.X, pt1_Global.Y, 0.0)
                                        Dim pozicija2 As New Point3d(pt2_Global.X, pt2_Global.Y, 0.0)

                                        ' ROTACIJA BLOK ovo je pravi kut

                                        Dim kutarotacije As Double = pt1_Global.GetVectorTo(pt2_Global).Angle

                                        ' ničeg s ostatak
                                        djid2 = ostatak2

                                        ' Distance from this segment's start, 250 - 120 = 130 in
                                        ' the example; djid2 took ostatak2's earlier value, which
                                        ' for this row is still 0 because this branch runs once
                                        ' per row.
                                        ostatak2 = duzina1 - djid

                                        ' PolarPoint gets the segment start, the segment direction
                                        ' and the distance; if it returns Nothing the base point
                                        ' falls back to (0, 0, 0).
                                        Dim pozicija0D = PolarPoint(pozicija, kutarotacije, ostatak2)
                                        Dim pozicijatip0D As Point3d
                                        If pozicija0D Is Nothing Then
                                            pozicijatip0D = New Point3d
                                        Else
                                            pozicijatip0D = CType(pozicija0D, Point3d)
                                        End If

                                        ' pozicija 0d
                                        Dim pozicijatip90D As Point3d

                                        ' kutarotacije3 is the direction of the offset from the
                                        ' axis, kutarotacije4 the block's rotation; both start at
                                        ' the segment angle minus kut90.
                                        Dim kutarotacije3 As Double = kutarotacije - kut90

                                        Dim kutarotacije4 As Double = kutarotacije - kut90

                                        ' Facing: 'U smjeru' keeps angle - kut90, 'Suprotno' uses
                                        ' angle + kut90, 'Prikljucak' uses the segment angle on
                                        ' 'Desno' and angle + kut180 on 'Lijevo'; any other text
                                        ' keeps the default, and matching is on the whole string.
                                        If ListView1.Items(iitems).SubItems(3).Text = "U smjeru" Then
                                            kutarotacije4 = kutarotacije - kut90
                                        End If

                                        If ListView1.Items(iitems).SubItems(3).Text = "Suprotno" Then
                                            kutarotacije4 = kutarotacije + kut90
                                        End If

                                        If ListView1.Items(iitems).SubItems(3).Text = "Prikljucak" And ListView1.Items(iitems).SubItems(2).Text = "Desno" Then
                                            kutarotacije4 = kutarotacije
                                        End If
                                        If ListView1.Items(iitems).SubItems(3).Text = "Prikljucak" And ListView1.Items(iitems).SubItems(2).Text = "Lijevo" Then
                                            kutarotacije4 = kutarotacije + kut180
                                        End If

                                        ' Side picks which way the offset goes: 'Lijevo' adds
                                        ' kut90, 'Desno' subtracts it, and any other text keeps
                                        ' the subtracting default.
                                        If ListView1.Items(iitems).SubItems(2).Text = "Lijevo" Then
                                            kutarotacije3 = kutarotacije + kut90
                                        End If

                                        If ListView1.Items(iitems).SubItems(2).Text = "Desno" Then
                                            kutarotacije3 = kutarotacije - kut90
                                        End If

                                        ' True only when ostatak2 is 0, i.e. the target falls
                                        ' exactly on the segment start, since djid2 holds this
                                        ' row's initial 0; then the offset is the field plus 2,
                                        ' e.g. chainage 100 with start 100 gives 10 + 2 = 12.
                                        If djid2 = ostatak2 Then
                                            mOffset = mOffset + 2.0

                                        Else
                                            mOffset = CType(NumericUpDown2.Value, Double)
                                        End If


                                        ' Offset point, where both the line ends and the block is
                                        ' inserted; this result is cast without a Nothing check.
                                        Dim pozicija90D = PolarPoint(pozicijatip0D, kutarotacije3, mOffset)

                                        pozicijatip90D = CType(pozicija90D, Point3d)

                                        ' Get the model-space
                                        Dim modelSpace As BlockTableRecord


                                        ' Opening model space again within the same transaction
                                        ' returns the object already open, so each placement
                                        ' writes to the same record.
                                        modelSpace =
        CType(tr.GetObject(bt(BlockTableRecord.ModelSpace),
          OpenMode.ForWrite),
            BlockTableRecord)

                                        ' Create, configure and add a line
                                        ' to the DB and database model-space
                                        Dim linija As New Line(pozicijatip0D, pozicijatip90D)
                                        ' The line runs from the axis point to the offset point
                                        ' and always goes into model space.
                                        linija.SetDatabaseDefaults(db)
                                        modelSpace.AppendEntity(linija)

                                        ' Tell the database about the new Line
                                        tr.AddNewlyCreatedDBObject(linija, True)


                                        ' Block name is 'PZ_' followed by the sign name; the block
                                        ' is inserted at the offset point and turned by the facing
                                        ' angle about that same point.
                                        crtaj_blok_1("PZ_" & ListView1.Items(iitems).SubItems(1).Text, pozicijatip90D, kutarotacije4, mOffset, pozicijatip90D)

                                        ' Marks the row as placed so the remaining segments are
                                        ' skipped.
                                        mBrojac = 1 ' SA OVIM STOPIRAMO

                                    End If
                                End If

                            Next ' segment pline

                        Next

                    End If


                    ' Commit changes to the database
                    tr.Commit()
                    tr.Dispose()

                End Using

            Case PromptStatus.Cancel

                Me.Show()
                Return
            Case PromptStatus.Error

                Me.Show()
                Return
            Case PromptStatus.None

                Me.Show()
                Return
        End Select

        ' Reached only after a successful selection; the form closes once all rows are processed.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Inserts one reference to block naziv_bloka at pozicija, loading its definition from a
    ''' drawing file found by name, turning each attribute definition into an attribute reference,
    ''' then rotating the reference by rotacija about tocka_rotacije around the current UCS Z axis.
    ''' INSUNITS is set to 4 for the work and restored on each normal exit path.
    ''' </summary>
    Public Shared Sub crtaj_blok_1(naziv_bloka As String, pozicija As Point3d, rotacija As Double, udaljenost As Double, tocka_rotacije As Point3d)


        Dim OLDINSUNITS1 = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("INSUNITS")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", 4)


        ' '0' marks that no file path was found.
        Dim blok_path As String = "0"

        ' The first item whose file name, without its extension, is the block name wins, so
        ' 'PZ_A1' does not match 'PZ_A10.dwg'.
        For i = 0 To mypalleteWD.ListBox1.Items.Count - 1

            If SymbolUtilityServices.GetBlockNameFromInsertPathName(mypalleteWD.ListBox1.Items(i).ToString) = naziv_bloka Then
                blok_path = mypalleteWD.ListBox1.Items(i).ToString
                Exit For
            End If
        Next


        ' With no matching file nothing is drawn and only INSUNITS is restored, at the end of the
        ' method.
        If blok_path = "0" Then
        Else

            Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
            Dim db As Database = doc.Database
            Dim ed As Editor = doc.Editor


            Using lockDoc As DocumentLock = doc.LockDocument()
                Dim ReferencedDwgID As ObjectId = ObjectId.Null

                ' Side database created without default contents and filled from the file;
                ' db.Insert then copies it into the drawing as a block definition named by the
                ' file path.
                Using ReferencedDB As New Database(False, True)

                    ReferencedDB.ReadDwgFile(blok_path, IO.FileShare.Read, True, "")
                    'Use Database.Insert to add Referenced Database to ReferencedDwgID

                    ReferencedDwgID = db.Insert(blok_path, ReferencedDB, True)

                    ' db.Insert above runs on every call, before the existence check; the branch
                    ' below decides whether that new definition or an existing one named naziv_bloka
                    ' is referenced.
                    Using transaction As Transaction = doc.TransactionManager.StartTransaction()

                        Dim blockTbl As BlockTable = CType(transaction.GetObject(db.BlockTableId, OpenMode.ForRead), BlockTable)

                        ' Check if the block definition already exists
                        If blockTbl.Has(naziv_bloka) = True Then

                            ' An existing definition with exactly this name is reused, and its
                            ' reference goes into model space.
                            Dim btrId As ObjectId = blockTbl(naziv_bloka)

                            ' Now add a BlockReference for the block to the drawing 
                            Dim br As BlockReference = New BlockReference(pozicija, btrId)

                            ' Identity transform, scale 1 and rotation 0 leave the reference
                            ' unturned; the real rotation comes last, after the attributes are
                            ' attached, so they turn with it.
                            Dim mTranslationMatrix3d As Matrix3d = Matrix3d.Identity
                            br.TransformBy(mTranslationMatrix3d)

                            br.ScaleFactors = New Scale3d(1, 1, 1)
                            identifikator = 0

                            br.Rotation = 0

                            br.Position = pozicija

                            ' Add to current model space
                            br.SetDatabaseDefaults(db)
                            Dim btrModel As BlockTableRecord = CType(transaction.
                            GetObject(blockTbl(BlockTableRecord.ModelSpace),
                                    OpenMode.ForWrite), BlockTableRecord)
                            ' Appended to model space before the transaction is told about it, as
                            ' the transaction requires.
                            btrModel.AppendEntity(br)

                            ' Add to transaction manager
                            transaction.AddNewlyCreatedDBObject(br, True)

                            ' Now follows a very common sequence, where we
                            ' need to get the attributes attached to the
                            ' block table record - from its defintion - and
                            ' add attributes to the inserted block, based
                            ' on them.

                            ' Now loop through the whole block definition
                            Dim btr2 As BlockTableRecord = CType(br.
                                BlockTableRecord.
                                GetObject(OpenMode.ForWrite), BlockTableRecord)

                            ' Each AttributeDefinition in the definition yields a new
                            ' AttributeReference on this reference; other entities are skipped.
                            Using btr2
                                Dim acAttRefColl As AttributeCollection
                                acAttRefColl = br.AttributeCollection

                                For Each id As ObjectId In btr2
                                    Dim ent As Entity = CType(id.GetObject(OpenMode.ForWrite), Entity)
                                    Dim attDef As AttributeDefinition = TryCast(ent, AttributeDefinition)
                                    If attDef = Nothing Then
                                        ' Not an attribute - move on
                                    Else
                                        ' Add a non-const version of our const attribute
                                        ' definition

                                        Dim attRef As AttributeReference = New AttributeReference()

                                        ' SetPropertiesFrom copies general entity properties such
                                        ' as layer and colour from the definition.
                                        attRef.SetPropertiesFrom(attDef)

                                        ' Set the visibility directly
                                        attRef.Visible = attDef.Visible

                                        ' If we are aligned then we'll also need
                                        ' to compute the alignment vector & point

                                        attRef.SetAttributeFromBlock(
                                        attDef, br.BlockTransform)

                                        ' A few more common properties

                                        attRef.HorizontalMode = attDef.HorizontalMode

                                        attRef.VerticalMode = attDef.VerticalMode

                                        attRef.Rotation = attDef.Rotation

                                        attRef.TextStyleId = attDef.TextStyleId

                                        ' Placed at the definition's position shifted by the
                                        ' insertion point, matching the unrotated, unscaled
                                        ' reference at this moment; e.g. definition at (0, 5) and
                                        ' insertion at (100, 200) gives (100, 205).
                                        attRef.Position = attDef.Position + pozicija.GetAsVector

                                        attRef.Tag = attDef.Tag

                                        attRef.FieldLength = attDef.FieldLength

                                        attRef.TextString = attDef.TextString

                                        ' Recomputes the alignment point for justified text from
                                        ' the properties just set.
                                        attRef.AdjustAlignment(db)


                                        ' Append the attribute

                                        acAttRefColl.AppendAttribute(attRef)

                                        ' Add the attribute to the transaction

                                        transaction.AddNewlyCreatedDBObject(attRef, True)

                                    End If
                                Next

                                ' The rotation axis is the current UCS Z axis through
                                ' tocka_rotacije, so in a tilted UCS the block turns about that
                                ' tilted axis.
                                Dim trenutniUCS = doc.Editor.CurrentUserCoordinateSystem
                                Dim trueUCS1 = trenutniUCS.CoordinateSystem3d

                                ' TransformBy on a block reference also moves its attribute
                                ' references, which is why this comes after they are appended.
                                br.TransformBy(Matrix3d.Rotation(rotacija, trueUCS1.Zaxis, tocka_rotacije))

                                transaction.Commit()
                                transaction.Dispose()

                            End Using

                            ' Restored here because Exit Sub skips the restore at the end of the
                            ' method.
                            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", OLDINSUNITS1)

                            Exit Sub

                        End If

                        blockTbl.UpgradeOpen()

                        Dim ReferencedDwgBTR As BlockTableRecord = CType(ReferencedDwgID.GetObject(OpenMode.ForWrite), BlockTableRecord)
                        ReferencedDwgBTR.UpgradeOpen()

                        ' The definition just created from the file is renamed to naziv_bloka, so
                        ' later calls find it with Has and take the reuse branch.
                        ReferencedDwgBTR.Name = naziv_bloka
                        ReferencedDwgBTR.DowngradeOpen()

                        Dim pronadjeniAttDef As AttributeDefinition

                        For Each id2 As ObjectId In ReferencedDwgBTR

                            Dim ent As Entity = id2.GetObject(OpenMode.ForWrite)

                            If TypeOf ent Is AttributeDefinition Then


                                pronadjeniAttDef = TryCast(ent,
                                    AttributeDefinition)



                            End If

                        Next



                        ' Unlike the reuse branch, this reference goes into the current space
                        ' rather than model space.
                        Dim btr As BlockTableRecord = CType(db.CurrentSpaceId.GetObject(OpenMode.ForWrite), BlockTableRecord)
                        Using btr

                            ' Create a BlockReference for the referenced block and add it to the current space
                            Using br As New BlockReference(pozicija, ReferencedDwgID)

                                ' Same steps as the reuse branch: unturned insertion, attribute
                                ' copying, then the final UCS rotation about tocka_rotacije.
                                Dim mTranslationMatrix3d As Matrix3d = Matrix3d.Identity
                                br.TransformBy(mTranslationMatrix3d)

                                br.ScaleFactors = New Scale3d(1, 1, 1)
                                identifikator = 0

                                br.Rotation = 0

                                br.Position = pozicija

                                btr.AppendEntity(br)
                                transaction.AddNewlyCreatedDBObject(br, True)

                                Using acBlkTblRec2 As BlockTableRecord = CType(br.BlockTableRecord.GetObject(OpenMode.ForWrite), BlockTableRecord)


                                    ' ENTITIES IN REFFERENCE 
                                    Dim acAttRefColl As AttributeCollection
                                    acAttRefColl = br.AttributeCollection


                                    For Each objID As ObjectId In acBlkTblRec2

                                        Dim ent As Entity = objID.GetObject(OpenMode.ForWrite)
                                        Dim attDef As AttributeDefinition = TryCast(ent,
                                AttributeDefinition)
                                        If attDef = Nothing Then
                                        Else

                                            ' Add a non-const version of our const attribute
                                            ' definition

                                            Dim attRef As AttributeReference =
                                        New AttributeReference()

                                            attRef.SetPropertiesFrom(attDef)

                                            ' Set the visibility directly

                                            attRef.Visible = attDef.Visible

                                            ' If we are aligned then we'll also need
                                            ' to compute the alignment vector & point

                                            attRef.SetAttributeFromBlock(
                           attDef, br.BlockTransform)

                                            ' A few more common properties

                                            attRef.HorizontalMode = attDef.HorizontalMode

                                            attRef.VerticalMode = attDef.VerticalMode

                                            attRef.Rotation = attDef.Rotation

                                            attRef.TextStyleId = attDef.TextStyleId

                                            attRef.Position = attDef.Position + pozicija.GetAsVector

                                            attRef.Tag = attDef.Tag

                                            attRef.FieldLength = attDef.FieldLength

                                            attRef.TextString = attDef.TextString

                                            attRef.AdjustAlignment(db)

                                            ' Append the attribute
                                            acAttRefColl.AppendAttribute(attRef)

                                            ' Add the attribute to the transaction
                                            transaction.AddNewlyCreatedDBObject(attRef, True)

                                        End If

                                    Next


                                    Dim trenutniUCS = doc.Editor.CurrentUserCoordinateSystem
                                    Dim trueUCS1 = trenutniUCS.CoordinateSystem3d

                                    ' originalni brojevi
                                    br.TransformBy(Matrix3d.Rotation(rotacija, trueUCS1.Zaxis, tocka_rotacije))

                                    transaction.Commit()
                                    transaction.Dispose()

                                End Using

                                Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", OLDINSUNITS1)

                            End Using
                        End Using

                        ' Regenerates the display after the new definition's transaction has
                        ' committed.
                        ed.Regen()

                    End Using
                End Using
            End Using

        End If


        ' Restores INSUNITS on the not-found path, and again after the new-definition path.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", OLDINSUNITS1)
    End Sub


    ''' <summary>
    ''' Reorders drawing inside the definition of the block reference ID_O: hatches with colour
    ''' index 10 go to the top, other hatches go to the bottom only when larger than every earlier
    ''' one, and polylines, lines, texts, circles, arcs and attribute definitions go to the top.
    ''' Returns True after committing when ID_O is a BlockReference and False otherwise; with no
    ''' declared return type the result is an Object.
    ''' </summary>
    Public Shared Function mjenjaj_draworder(ID_O As ObjectId)

        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database

        Using tr As Transaction = db.TransactionManager.StartTransaction()

            ' MaxArea holds the largest area among the non-10 hatches met so far; prvi_hatch
            ' counts them.
            Dim MaxArea = 0.0
            ' nije postavljen prvi
            Dim prvi_hatch As Integer = 0

            Dim ent As Entity = tr.GetObject(ID_O, OpenMode.ForWrite)


            If TypeOf ent Is BlockReference Then
                Dim objBlockRef As BlockReference = ent

                Dim ABtr As BlockTableRecord = tr.GetObject(objBlockRef.BlockTableRecord, OpenMode.ForWrite)
                For Each objID As ObjectId In ABtr


                    Dim entBlok As Entity = tr.GetObject(objID, OpenMode.ForWrite)

                    If (TypeOf entBlok Is Hatch) Then

                        Dim acHatch As Hatch = entBlok
                        If acHatch.ColorIndex = 10 Then
                            ' Fetching the draw-order table again in the same transaction returns
                            ' the object already open.
                            Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                            Dim oIdCol As New ObjectIdCollection
                            oIdCol.Add(entBlok.ObjectId)
                            oDrawing.MoveToTop(oIdCol)

                        Else

                            ' The first non-10 hatch always goes to the bottom; each later one
                            ' only if its area beats every earlier one, so with areas 5, 3, 8 the
                            ' 5 and then the 8 are moved, the 8 ends lowest and the 3 keeps its
                            ' place.
                            If prvi_hatch = 0 Then
                                MaxArea = acHatch.Area

                                Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                                Dim oIdCol As New ObjectIdCollection
                                oIdCol.Add(entBlok.ObjectId)
                                oDrawing.MoveToBottom(oIdCol)
                            Else
                                If MaxArea < acHatch.Area Then
                                    MaxArea = acHatch.Area
                                    Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                                    Dim oIdCol As New ObjectIdCollection
                                    oIdCol.Add(entBlok.ObjectId)
                                    oDrawing.MoveToBottom(oIdCol)
                                End If
                            End If

                            prvi_hatch = prvi_hatch + 1

                        End If

                    End If


                    ' move to TOP

                    If (TypeOf entBlok Is Polyline) Then


                        ' Each MoveToTop puts one entity above all others, so among the types
                        ' below the one met last in the definition ends on top, above the
                        ' colour-10 hatches as well.
                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)


                    End If

                    If (TypeOf entBlok Is Polyline2d) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If

                    If (TypeOf entBlok Is Polyline3d) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If

                    If (TypeOf entBlok Is Line) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If

                    If (TypeOf entBlok Is DBText) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If

                    If (TypeOf entBlok Is MText) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If

                    If (TypeOf entBlok Is Circle) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If


                    If (TypeOf entBlok Is Arc) Then


                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If


                    If (TypeOf entBlok Is AttributeDefinition) Then

                        Dim oDrawing As DrawOrderTable = tr.GetObject(ABtr.DrawOrderTableId, OpenMode.ForWrite)
                        Dim oIdCol As New ObjectIdCollection
                        oIdCol.Add(entBlok.ObjectId)
                        oDrawing.MoveToTop(oIdCol)

                    End If

                    ' Flags the reference's graphics as modified for each entity visited, so the
                    ' new order is redrawn after commit.
                    objBlockRef.RecordGraphicsModified(True)
                    tr.TransactionManager.QueueForGraphicsFlush()

                Next

                tr.Commit()
                tr.Dispose()

                Return True

            End If

        End Using
        ' Not a block reference: nothing is changed and the transaction ends uncommitted.
        Return False

    End Function

    ''' <summary>
    ''' Inserts the drawing file at path putanja_bloka as a block named after the file, then places one
    ''' reference to it at insertna_tocka with rotation rotacija in the current space.
    ''' </summary>
    Public Sub Insert_blok_konverzija(putanja_bloka As String, insertna_tocka As Point3d, rotacija As Double)

        ' Errors do not leave the method; each failing statement is skipped and the next runs, so
        ' INSUNITS is still restored at the end.
        On Error Resume Next

        Dim OLDINSUNITS1 = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("INSUNITS")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", 4)


        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor

        Using trr As DocumentLock = doc.LockDocument()

            Using ReferencedDB As New Database(False, True)

                'ovdje trebamo definirati put i naziv


                ReferencedDB.ReadDwgFile(putanja_bloka, IO.FileShare.Read, True, "")
                'Use Database.Insert to add Referenced Database to ReferencedDwgID

                Using tr As Transaction = doc.TransactionManager.StartTransaction()

                    Dim imeClippedBloka_povrataka As String = ""

                    If imeClippedBloka_povrataka = "" Then
                        Dim dijelovi As String() = putanja_bloka.Split(New Char() {"\"c})

                        ' Block name is the last backslash-separated part minus its last four
                        ' characters, e.g. 'znakovi\PZ_A1.dwg' gives 'PZ_A1'; any four-character
                        ' ending is cut, whatever it is.
                        imeClippedBloka_povrataka = dijelovi(UBound(dijelovi))
                        imeClippedBloka_povrataka = Strings.Left(imeClippedBloka_povrataka, imeClippedBloka_povrataka.Length - 4)

                    End If

                    ' Copies the file's contents into the drawing as a definition with that name;
                    ' a null ID means nothing was inserted, and the method stops after restoring
                    ' INSUNITS.
                    Dim ID_BLOKA As ObjectId = db.Insert(imeClippedBloka_povrataka, ReferencedDB, True)

                    If ID_BLOKA.IsNull = True Then
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", OLDINSUNITS1)

                        Exit Sub
                    End If

                    Dim btr As BlockTableRecord = TryCast(tr.GetObject(db.CurrentSpaceId,
                        OpenMode.ForWrite), BlockTableRecord)

                    Dim br3 As New BlockReference(insertna_tocka, ID_BLOKA)

                    btr.AppendEntity(br3)

                    br3.SetDatabaseDefaults()

                    ' Set the rotation for this instance of the block reference
                    br3.Rotation = rotacija

                    ' The rotation set above turns the reference about its insertion point in its
                    ' own plane, not about a UCS axis as crtaj_blok_1 does.
                    tr.AddNewlyCreatedDBObject(br3, True)

                    tr.Commit()

                End Using

            End Using
        End Using
        ' Restores the INSUNITS value saved at the start.
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", OLDINSUNITS1)

    End Sub

End Class
