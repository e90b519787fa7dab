' A palette control for an AutoCAD plug-in that loads categories of drawing files, shows per-entry
' values, and inserts the selected drawing as a block. Each category button clears the shared
' LISTA_IME/LISTA_A/LISTA_B/LISTA_C lists, reads the base folder from the registry into
' Putanja_Glavnog_Foldera, calls popuni_datagrid, parses that category's CSV, and marks its own
' button SkyBlue. Selecting a grid row stores its index in Index_reda and fills the text boxes
' from the matching CSV entry. crtaj_blok later uses Index_reda to pick a file path from
' mypalleteWD.ListBox1, inserts it, lets the user drag it into place, and builds its attributes.
' mjenjaj_draworder reorders the entities inside a block reference's definition.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.IO

Public Class UserControl1

    ''' <summary>
    ''' Inserts the DWG whose path is the ListBox1 item at Index_reda as a block, places it by
    ''' dragging, then creates attribute references from the definition's attribute definitions. On
    ''' Error Resume Next is in effect, so any failing statement is skipped and execution continues
    ''' with the next one. INSUNITS is saved, set to 4 while the file is inserted, and written back
    ''' before each Return or Exit Sub and at the end.
    ''' </summary>
    Public Shared Sub crtaj_blok()
        On Error Resume Next
        Dim nasli_ime As String = ""
        Dim nasli_sifru As String = ""
        Dim system_jedinica = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("INSUNITS")
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", 4)
        ' Index_reda must already be set by the grid handlers; the list item text is used directly
        ' as the file path.
        Dim trazi_ime As String = mypalleteWD.ListBox1.Items.Item(Index_reda).ToString
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Dim ed As Editor = doc.Editor
        ' The side database is built without a default drawing so that ReadDwgFile can fill it. It
        ' is disposed by Using once the block definition has been copied into the active drawing.
        Using localDb As Database = New Database(False, True)
            localDb.ReadDwgFile(trazi_ime, FileShare.Read, True, Nothing)
            Using tr As Transaction = doc.TransactionManager.StartTransaction
                ' The block name comes from the file name in the path. Mid with start 4 keeps
                ' everything from the fourth character on, e.g. "AB_123" gives "123". That value
                ' becomes the first attribute's text further down.
                Dim blockName As String = SymbolUtilityServices.GetBlockNameFromInsertPathName(trazi_ime)
                nasli_ime = blockName
                nasli_sifru = Mid(nasli_ime, 4)
                ' The definition is copied into the active database under blockName; a null id
                ' means nothing usable was created, so the method stops before adding any
                ' reference.
                Dim id As ObjectId = db.Insert(blockName, localDb, True)
                If (id.IsNull) Then
                    ed.WriteMessage(vbLf & "Failed to insert block")
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", system_jedinica)
                    Return
                End If
                ' The new reference goes into whichever space is current, not always model space.
                Dim btr As BlockTableRecord = CType(tr.GetObject(db.CurrentSpaceId, OpenMode.ForWrite), BlockTableRecord)
                ' The reference starts at the origin; the real position is only assigned after the
                ' drag, from ins_TOCKA.
                Dim br As BlockReference = New BlockReference(New Point3d(0.0, 0.0, 0.0), id)
                btr.AppendEntity(br)
                br.SetDatabaseDefaults()
                tr.AddNewlyCreatedDBObject(br, True)
                'DOSLO IM JE U BLOKU NA OSNOVU CIJEG IMENA CEMO DA OTVORIMO RESOURSE
                identifikator = 0
                ' Rotation is forced to 0, which is why the attribute positions below only need a
                ' translation by the insertion point.
                br.Rotation = 0
                Dim ben As New insertBlock(br)
                ed.Drag(ben)
                ' If identifikator is still 0 after the drag, the transaction is disposed without
                ' Commit. That rolls back the block reference appended above, and the method
                ' leaves after restoring INSUNITS.
                If identifikator = 0 Then
                    tr.Dispose()
                    Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", system_jedinica)
                    Exit Sub
                End If
                ' ins_TOCKA is read only after ed.Drag returns; the reference is moved there
                ' before its attributes are built, so br.BlockTransform already includes the final
                ' position.
                br.Position = ins_TOCKA
                Using btr1 As BlockTableRecord = CType(br.BlockTableRecord.GetObject(OpenMode.ForRead),
                                  BlockTableRecord)
                    Dim ar As AttributeCollection = br.AttributeCollection
                    ' broj_atributa counts attribute definitions in definition order and is used
                    ' only to find the first one.
                    Dim broj_atributa As Integer = 0
                    For Each oid As ObjectId In btr1
                        Dim Temp As Entity = oid.GetObject(OpenMode.ForRead)
                        If TypeOf (Temp) Is AttributeDefinition Then
                            Dim AttDef As AttributeDefinition = Temp
                            If AttDef Is Nothing Then
                            Else
                                Dim AttRef As AttributeReference = New AttributeReference()
                                AttRef.SetPropertiesFrom(AttDef)
                                AttRef.Visible = AttDef.Visible
                                ' SetAttributeFromBlock applies the block transform. Position is
                                ' then overwritten with the definition position shifted by
                                ' ins_TOCKA, e.g. a definition at (2,5) with the block placed at
                                ' (100,50) ends at (102,55).
                                AttRef.SetAttributeFromBlock(AttDef, br.BlockTransform)
                                AttRef.HorizontalMode = AttDef.HorizontalMode
                                AttRef.VerticalMode = AttDef.VerticalMode
                                AttRef.Rotation = AttDef.Rotation
                                AttRef.TextStyleId = AttDef.TextStyleId
                                AttRef.Position = AttDef.Position + ins_TOCKA.GetAsVector()
                                AttRef.Tag = AttDef.Tag
                                AttRef.FieldLength = AttDef.FieldLength
                                ' Only the first attribute definition found gets the name-derived
                                ' code. Every later attribute keeps the value it took from its
                                ' definition.
                                If broj_atributa = 0 Then
                                    AttRef.TextString = nasli_sifru
                                End If
                                ' Alignment is recomputed after position and justification are
                                ' set, so aligned text sits where the definition intended relative
                                ' to the block.
                                AttRef.AdjustAlignment(db)
                                ar.AppendAttribute(AttRef)
                                tr.AddNewlyCreatedDBObject(AttRef, True)
                            End If
                            ' The counter is incremented for every attribute definition, including
                            ' one that fails the Nothing check, so the "first" attribute is always
                            ' the first definition in the record.
                            broj_atributa = broj_atributa + 1
                        End If
                    Next
                End Using
                tr.Commit()
                tr.Dispose()
            End Using
        End Using
        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("INSUNITS", system_jedinica)

    End Sub

    ''' <summary>
    ''' A click on cell content records the current row as the one crtaj_blok will insert.
    ''' </summary>
    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick
        Dim index As Integer = DataGridView1.CurrentRow.Index
        Index_reda = index
    End Sub

    ''' <summary>
    ''' Same as a single click: only Index_reda is updated, no insertion is started here.
    ''' </summary>
    Private Sub DataGridView1_CellContentDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentDoubleClick
        Dim index As Integer = DataGridView1.CurrentRow.Index
        Index_reda = index
    End Sub

    ''' <summary>
    ''' Keeps Index_reda in step with the grid selection and shows the selected entry's values. On
    ''' Error Resume Next covers a missing current row or an empty cell during grid refills, where
    ''' these steps would otherwise throw.
    ''' </summary>
    Private Sub DataGridView1_SelectionChanged(sender As Object, e As EventArgs) Handles DataGridView1.SelectionChanged
        On Error Resume Next
        Dim index As Integer = DataGridView1.CurrentRow.Index
        Index_reda = index
        ' Column 1 of the row holds the name, and three characters from position 4 form the key
        ' looked up in LISTA_IME. For example "ABC123XYZ" gives "123".
        Label1.Text = DataGridView1.Rows(index).Cells(1).Value.ToString
        Dim pozicija As String = Mid(Label1.Text, 4, 3)

        ' Button7 is SkyBlue only while the H category is loaded. In that case just TextBox1 and
        ' TextBox3 are filled, and TextBox2 is neither cleared nor set.
        If mypalleteWD.Button7.BackColor = Color.SkyBlue Then
            TextBox1.Text = ""
            TextBox3.Text = ""
            ' The loop does not stop on a match, so with duplicate names in LISTA_IME the last
            ' matching entry's values win. If nothing matches, the boxes stay empty.
            For i = 0 To LISTA_IME.Count - 1
                If LISTA_IME(i) = pozicija Then
                    ' "0" is what the CSV loader stores for an empty field, so it is shown as an
                    ' empty box.
                    If LISTA_A(i).ToString = "0" Then
                        TextBox1.Text = ""
                    Else
                        TextBox1.Text = LISTA_A(i).ToString
                    End If
                    If LISTA_C(i).ToString = "0" Then
                        TextBox3.Text = ""
                    Else
                        TextBox3.Text = LISTA_C(i).ToString
                    End If

                End If
            Next
        Else
            ' For every other category all three boxes are cleared first and then filled from the
            ' A, B and C lists.
            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox3.Text = ""
            For i = 0 To LISTA_IME.Count - 1
                If LISTA_IME(i) = pozicija Then
                    If LISTA_A(i).ToString = "0" Then
                        TextBox1.Text = ""
                    Else
                        TextBox1.Text = LISTA_A(i).ToString
                    End If
                    If LISTA_B(i).ToString = "0" Then
                        TextBox2.Text = ""
                    Else
                        TextBox2.Text = LISTA_B(i).ToString
                    End If
                    If LISTA_C(i).ToString = "0" Then
                        TextBox3.Text = ""
                    Else
                        TextBox3.Text = LISTA_C(i).ToString
                    End If

                End If
            Next


        End If
    End Sub

    ''' <summary>
    ''' Reorders entities inside the definition of the block referenced by ID_O, changing the block
    ''' record's draw order table. Returns True after committing when ID_O is a block reference and
    ''' False otherwise, in which case nothing is changed.
    ''' </summary>
    Public Shared Function mjenjaj_draworder(ByVal ID_O As ObjectId)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        Dim db As Database = doc.Database
        Using tr As Transaction = db.TransactionManager.StartTransaction
            ' area_broj holds the largest hatch area seen so far, and brojac counts hatches that
            ' are not color index 10.
            Dim area_broj As Double = 0
            Dim brojac As Integer = 0
            Dim ent As Entity = CType(tr.GetObject(ID_O, OpenMode.ForWrite), Entity)
            If TypeOf ent Is BlockReference Then
                Dim brname As BlockReference = CType(ent, BlockReference)
                Dim btr_br As BlockTableRecord = CType(tr.GetObject(brname.BlockTableRecord, OpenMode.ForWrite), BlockTableRecord)
                ' Entities are handled in the record's iteration order, and each MoveToTop puts
                ' the entity above everything moved before it. The last matching entity visited
                ' therefore ends up topmost.
                For Each objId As ObjectId In btr_br

                    Dim ento As Entity = CType(tr.GetObject(objId, OpenMode.ForWrite), Entity)
                    If TypeOf ento Is Hatch Then
                        Dim ht As Hatch = CType(ento, Hatch)
                        ' Hatches with color index 10 go to the top. Linework, text, circles, arcs
                        ' and attribute definitions visited later are also moved to the top, so
                        ' those end up above such a hatch.
                        If ht.ColorIndex = 10 Then
                            Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                            Dim idColl As ObjectIdCollection = New ObjectIdCollection()
                            idColl.Add(ento.ObjectId)
                            dot.MoveToTop(idColl)

                        Else
                            ' The first other hatch goes to the bottom. A later one also goes to
                            ' the bottom only when its area is larger than every earlier one. For
                            ' areas 5, 3, 8: the 5 goes to the bottom, 3 stays where it is, and 8
                            ' goes below 5. The largest hatch therefore ends lowest.
                            If brojac = 0 Then
                                area_broj = ht.Area
                                Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                                Dim idColl As ObjectIdCollection = New ObjectIdCollection
                                idColl.Add(ento.ObjectId)
                                dot.MoveToBottom(idColl)
                            Else
                                If area_broj < ht.Area Then
                                    area_broj = ht.Area
                                    Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                                    Dim idColl As ObjectIdCollection = New ObjectIdCollection
                                    idColl.Add(ento.ObjectId)
                                    dot.MoveToBottom(idColl)
                                End If
                            End If
                            brojac = brojac + 1
                        End If
                    End If
                    ' Polylines, lines, text, circles, arcs and attribute definitions are all
                    ' moved to the top, so outlines and labels draw over the fill hatches.
                    If TypeOf ento Is Polyline Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is Polyline2d Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is Polyline3d Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is Line Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is DBText Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is MText Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is Circle Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is Arc Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    If TypeOf ento Is AttributeDefinition Then
                        Dim dot As DrawOrderTable = tr.GetObject(btr_br.DrawOrderTableId, OpenMode.ForWrite)
                        Dim idColl As ObjectIdCollection = New ObjectIdCollection
                        idColl.Add(ento.ObjectId)
                        dot.MoveToTop(idColl)
                    End If
                    ' Marking the reference modified and queueing a graphics flush makes the new
                    ' order visible without a manual regen.
                    brname.RecordGraphicsModified(True)
                    tr.TransactionManager.QueueForGraphicsFlush()
                Next
                tr.Commit()
                tr.Dispose()
                Return True
            End If
        End Using
        Return False
    End Function


    ''' <summary>
    ''' Focus goes to the AutoCAD main window before the modeless dialog opens.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        Dim Form_znakovi = New Form_znakovi
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(Form_znakovi)
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        Dim doc As Document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument
        ' The two escape characters cancel any command in progress. ZNAKOVICP1 is then queued,
        ' with the trailing space acting as Enter, and without echo to the command line.
        doc.SendStringToExecute(ChrW(27) & ChrW(27), True, False, False)
        doc.SendStringToExecute("ZNAKOVICP1 ", True, False, False)
    End Sub
    ''' <summary>
    ''' Column sorting is switched off, so row indexes stay in the order the rows were added.
    ''' Index_reda is taken from those row indexes.
    ''' </summary>
    Private Sub UserControl1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        For Each Column As DataGridViewColumn In DataGridView1.Columns
            Column.SortMode = DataGridViewColumnSortMode.NotSortable
        Next



        With DataGridView1
            .BackgroundColor = Drawing.Color.White
            .DefaultCellStyle.BackColor = Drawing.Color.White
            .RowsDefaultCellStyle.BackColor = Drawing.Color.White
            .AlternatingRowsDefaultCellStyle.BackColor = Drawing.Color.White

        End With
    End Sub

    ''' <summary>
    ''' When the pointer leaves the palette, keyboard focus is handed back to the AutoCAD main
    ''' window.
    ''' </summary>
    Private Sub UserControl1_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        SetFocus(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle)
        Dim Form1 = New Form1
        Autodesk.AutoCAD.ApplicationServices.Application.ShowModelessDialog(Form1)
    End Sub

    ''' <summary>
    ''' Loads the A category. The lists are cleared first so that clicking again does not append a
    ''' second copy of every entry.
    ''' </summary>
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()
        Err.Number = 0
        ' The registry value is the base folder, and the category subfolder is appended to it, so
        ' the stored path must end with a separator. popuni_datagrid is called only after
        ' Putanja_Glavnog_Foldera points at the category folder.
        Putanja_Glavnog_Foldera = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
        Putanja_Glavnog_Foldera &= "A_ZNAKOVI\"
        popuni_datagrid()
        Dim strFile As String = Putanja_Glavnog_Foldera & "A_ZNAKOVI.csv"
        Dim fileReader As StreamReader
        fileReader = File.OpenText(strFile)
        Dim my_input As String
        While fileReader.Peek <> -1
            my_input = fileReader.ReadLine
            ' Lines without a comma are skipped.
            If InStr(1, my_input, ",", CompareMethod.Binary) = 0 Then
            Else
                ' Appending ",,," guarantees at least four fields, so indexes 1 to 3 always exist.
                ' For example "X12,5,,7" gives X12, 5, "" and 7, and the empty field becomes "0".
                ' Fields after the fourth are ignored.
                Dim parametri As String() = (my_input & ",,,").Split(","c)
                If parametri(1) = "" Then
                    parametri(1) = "0"
                End If
                If parametri(2) = "" Then
                    parametri(2) = "0"
                End If
                If parametri(3) = "" Then
                    parametri(3) = "0"
                End If
                ' "$" stands for a comma inside a field, since commas separate fields; "2$5"
                ' becomes "2,5". This runs after the empty check, so a field holding only "$"
                ' becomes "," rather than "0".
                parametri(1) = parametri(1).Replace("$", ",")
                parametri(2) = parametri(2).Replace("$", ",")
                parametri(3) = parametri(3).Replace("$", ",")

                ' The four lists are appended together, so one index refers to the same CSV line
                ' in each; SelectionChanged relies on that alignment.
                LISTA_IME.Add(parametri(0))
                LISTA_A.Add(parametri(1))
                LISTA_B.Add(parametri(2))
                LISTA_C.Add(parametri(3))
            End If
        End While
        fileReader.Close()
        ' Index 0 is read unconditionally, so the CSV must contain at least one line with a comma,
        ' and the grid must have at least one row.
        TextBox1.Text = LISTA_A(0)
        TextBox2.Text = LISTA_B(0)
        TextBox3.Text = LISTA_C(0)
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString

        ' A "0" here is the loader's placeholder for an empty field, so it is shown as blank.
        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        ' The active category's button is SkyBlue and all others Yellow; SelectionChanged reads
        ' these colors to tell which category is loaded.
        mypalleteWD.Button4.BackColor = Drawing.Color.SkyBlue
        mypalleteWD.Button5.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button6.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button7.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button8.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button9.BackColor = Drawing.Color.Yellow
    End Sub

    ''' <summary>
    ''' Same loading steps as the A category, using the B_ZNAKOVI folder and CSV, and marking
    ''' Button5 as active.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()
        Err.Number = 0
        Putanja_Glavnog_Foldera = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
        Putanja_Glavnog_Foldera &= "B_ZNAKOVI\"
        popuni_datagrid()
        Dim strFile As String = Putanja_Glavnog_Foldera & "B_ZNAKOVI.csv"
        Dim fileReader As StreamReader
        fileReader = File.OpenText(strFile)
        Dim my_input As String
        While fileReader.Peek <> -1
            my_input = fileReader.ReadLine
            If InStr(1, my_input, ",", CompareMethod.Binary) = 0 Then
            Else
                Dim parametri As String() = (my_input & ",,,").Split(","c)
                If parametri(1) = "" Then
                    parametri(1) = "0"
                End If
                If parametri(2) = "" Then
                    parametri(2) = "0"
                End If
                If parametri(3) = "" Then
                    parametri(3) = "0"
                End If
                parametri(1) = parametri(1).Replace("$", ",")
                parametri(2) = parametri(2).Replace("$", ",")
                parametri(3) = parametri(3).Replace("$", ",")

                LISTA_IME.Add(parametri(0))
                LISTA_A.Add(parametri(1))
                LISTA_B.Add(parametri(2))
                LISTA_C.Add(parametri(3))
            End If
        End While
        fileReader.Close()
        TextBox1.Text = LISTA_A(0)
        TextBox2.Text = LISTA_B(0)
        TextBox3.Text = LISTA_C(0)
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString

        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        mypalleteWD.Button4.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button5.BackColor = Drawing.Color.SkyBlue
        mypalleteWD.Button6.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button7.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button8.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button9.BackColor = Drawing.Color.Yellow
    End Sub

    ''' <summary>
    ''' Same loading steps for C_ZNAKOVI, marking Button6 as active.
    ''' </summary>
    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()
        Err.Number = 0
        Putanja_Glavnog_Foldera = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
        Putanja_Glavnog_Foldera &= "C_ZNAKOVI\"
        popuni_datagrid()
        Dim strFile As String = Putanja_Glavnog_Foldera & "C_ZNAKOVI.csv"
        Dim fileReader As StreamReader
        fileReader = File.OpenText(strFile)
        Dim my_input As String
        While fileReader.Peek <> -1
            my_input = fileReader.ReadLine
            If InStr(1, my_input, ",", CompareMethod.Binary) = 0 Then
            Else
                Dim parametri As String() = (my_input & ",,,").Split(","c)
                If parametri(1) = "" Then
                    parametri(1) = "0"
                End If
                If parametri(2) = "" Then
                    parametri(2) = "0"
                End If
                If parametri(3) = "" Then
                    parametri(3) = "0"
                End If
                parametri(1) = parametri(1).Replace("$", ",")
                parametri(2) = parametri(2).Replace("$", ",")
                parametri(3) = parametri(3).Replace("$", ",")

                LISTA_IME.Add(parametri(0))
                LISTA_A.Add(parametri(1))
                LISTA_B.Add(parametri(2))
                LISTA_C.Add(parametri(3))
            End If
        End While
        fileReader.Close()
        TextBox1.Text = LISTA_A(0)
        TextBox2.Text = LISTA_B(0)
        TextBox3.Text = LISTA_C(0)
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString

        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        mypalleteWD.Button4.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button5.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button6.BackColor = Drawing.Color.SkyBlue
        mypalleteWD.Button7.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button8.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button9.BackColor = Drawing.Color.Yellow
    End Sub

    ''' <summary>
    ''' Loads H_ZNAKOVI and marks Button7 SkyBlue; that color is the flag that makes
    ''' SelectionChanged leave TextBox2 alone.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()
        Err.Number = 0
        Putanja_Glavnog_Foldera = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
        Putanja_Glavnog_Foldera &= "H_ZNAKOVI\"
        popuni_datagrid()
        Dim strFile As String = Putanja_Glavnog_Foldera & "H_ZNAKOVI.csv"
        Dim fileReader As StreamReader
        fileReader = File.OpenText(strFile)
        Dim my_input As String
        While fileReader.Peek <> -1
            my_input = fileReader.ReadLine
            If InStr(1, my_input, ",", CompareMethod.Binary) = 0 Then
            Else
                Dim parametri As String() = (my_input & ",,,").Split(","c)
                If parametri(1) = "" Then
                    parametri(1) = "0"
                End If
                If parametri(2) = "" Then
                    parametri(2) = "0"
                End If
                If parametri(3) = "" Then
                    parametri(3) = "0"
                End If
                parametri(1) = parametri(1).Replace("$", ",")
                parametri(2) = parametri(2).Replace("$", ",")
                parametri(3) = parametri(3).Replace("$", ",")

                LISTA_IME.Add(parametri(0))
                LISTA_A.Add(parametri(1))
                LISTA_B.Add(parametri(2))
                LISTA_C.Add(parametri(3))
            End If
        End While
        fileReader.Close()
        TextBox1.Text = LISTA_A(0)
        TextBox2.Text = LISTA_B(0)
        TextBox3.Text = LISTA_C(0)
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString

        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        mypalleteWD.Button4.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button5.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button6.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button7.BackColor = Drawing.Color.SkyBlue
        mypalleteWD.Button8.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button9.BackColor = Drawing.Color.Yellow
    End Sub

    ''' <summary>
    ''' Same loading steps for K_ZNAKOVI, marking Button8 as active.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()
        Err.Number = 0
        Putanja_Glavnog_Foldera = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
        Putanja_Glavnog_Foldera &= "K_ZNAKOVI\"
        popuni_datagrid()
        Dim strFile As String = Putanja_Glavnog_Foldera & "K_ZNAKOVI.csv"
        Dim fileReader As StreamReader
        fileReader = File.OpenText(strFile)
        Dim my_input As String
        While fileReader.Peek <> -1
            my_input = fileReader.ReadLine
            If InStr(1, my_input, ",", CompareMethod.Binary) = 0 Then
            Else
                Dim parametri As String() = (my_input & ",,,").Split(","c)
                If parametri(1) = "" Then
                    parametri(1) = "0"
                End If
                If parametri(2) = "" Then
                    parametri(2) = "0"
                End If
                If parametri(3) = "" Then
                    parametri(3) = "0"
                End If
                parametri(1) = parametri(1).Replace("$", ",")
                parametri(2) = parametri(2).Replace("$", ",")
                parametri(3) = parametri(3).Replace("$", ",")

                LISTA_IME.Add(parametri(0))
                LISTA_A.Add(parametri(1))
                LISTA_B.Add(parametri(2))
                LISTA_C.Add(parametri(3))
            End If
        End While
        fileReader.Close()
        TextBox1.Text = LISTA_A(0)
        TextBox2.Text = LISTA_B(0)
        TextBox3.Text = LISTA_C(0)
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString

        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        mypalleteWD.Button4.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button5.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button6.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button7.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button8.BackColor = Drawing.Color.SkyBlue
        mypalleteWD.Button9.BackColor = Drawing.Color.Yellow
    End Sub

    ''' <summary>
    ''' The OSTALO folder has no CSV step, so the four lists stay empty after clearing. Row
    ''' selection then finds no matches and leaves the text boxes blank.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()
        Err.Number = 0
        Putanja_Glavnog_Foldera = Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
        Putanja_Glavnog_Foldera &= "OSTALO\"
        popuni_datagrid()
        TextBox1.Clear()
        TextBox2.Clear()
        TextBox3.Clear()
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString

        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        mypalleteWD.Button4.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button5.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button6.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button7.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button8.BackColor = Drawing.Color.Yellow
        mypalleteWD.Button9.BackColor = Drawing.Color.SkyBlue
    End Sub
End Class
