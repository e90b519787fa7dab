' The add-in's commands and forms as the host stand-in runs them, on the sample sign folders in stubs/samples.
Imports System.IO
Imports System.Reflection
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Host
Imports Xunit
Imports Core = Autodesk.AutoCAD.ApplicationServices.Core

Public Class ZnakoviTests
    ''' <summary>
    ''' Goes four directories up from the test assembly's folder to reach the sample sign folders.
    ''' The trailing slash matters because paths are built by plain concatenation.
    ''' </summary>
    Private Shared ReadOnly samples As String = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(ZnakoviTests).Assembly.Location), "../../../../stubs/samples")) & "/"

    ''' <summary>
    ''' Stores the samples path under the registry value Putanja, then registers the add-in's
    ''' commands and runs the palette command once, so the palette and its grid exist before any
    ''' test touches them.
    ''' </summary>
    Shared Sub New()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", samples)
        Program.Pokreni(New Form, GetType(NAREDBE).Assembly.Location)
        Program.Izvrsi("ZNAKOVICP")
    End Sub

    ''' <summary>
    ''' Each prompt takes the next answer. Once the answers run out, ReadLine gives Nothing, the
    ''' same as the host at the end of standard input.
    ''' </summary>
    Private Shared Sub Odgovori(ParamArray redovi As String())
        Dim red As New Queue(Of String)(redovi)
        Editor.ReadLine = Function() If(red.Count > 0, red.Dequeue(), Nothing)
    End Sub

    ''' <summary>
    ''' Lists model-space entities in table order. Tests rely on new entities coming last, through
    ''' Last() and Skip(count taken before).
    ''' </summary>
    Private Shared Function Crtez() As List(Of Entity)
        Dim db = Core.Application.DocumentManager.MdiActiveDocument.Database
        Return CType(db.CurrentSpaceId.GetObject(OpenMode.ForRead), BlockTableRecord).Select(Function(id) CType(id.GetObject(OpenMode.ForRead), Entity)).ToList()
    End Function

    Private Shared Function Atributi(br As BlockReference) As String
        Return String.Join(" ", br.AttributeCollection.Select(Function(id) CType(id.GetObject(OpenMode.ForRead), AttributeReference)).Select(Function(a) a.Tag & "=" & a.TextString))
    End Function

    ''' <summary>Clicks a button that the designer hides.</summary>
    Private Shared Sub Klikni(kontrola As Object, gumb As String)
        ' Calls the private Click handler by name with a null sender. This reaches buttons the
        ' designer keeps out of public fields.
        kontrola.GetType().GetMethod(gumb & "_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(kontrola, {Nothing, EventArgs.Empty})
    End Sub

    Private Shared Sub Odaberi(red As Integer)
        ' Setting the current cell in the name column raises the selection change that fills the
        ' labels and text boxes.
        mypalleteWD.DataGridView1.CurrentCell = mypalleteWD.DataGridView1.Rows(red).Cells(1)
    End Sub

    <Fact>
    Public Sub Palette_command_loads_the_first_category_and_runs_again()
        mypalleteWD.Button5.PerformClick()
        Program.Izvrsi("ZNAKOVICP")
        Assert.Equal("PZ_A01", mypalleteWD.DataGridView1.Rows(0).Cells(1).Value)
        Assert.True(NAREDBE.m_ps.Visible)
        ' The palette command shows the A category: three names without the PZ_ prefix, with the
        ' first row selected.
        Assert.Equal({"A01", "A02", "A03"}, LISTA_IME)
        Assert.Equal("900", mypalleteWD.TextBox1.Text)
        Assert.Equal("", mypalleteWD.TextBox3.Text)
        Assert.Equal(Color.SkyBlue, mypalleteWD.Button4.BackColor)
        Assert.Equal(Color.Yellow, mypalleteWD.Button9.BackColor)
        Assert.Equal(mypalleteWD.DataGridView1.Rows(0).Cells(1).Value, mypalleteWD.Label1.Text)
    End Sub

    <Fact>
    Public Sub Thumbnails_fill_the_grid_with_pictures_names_and_paths()
        ' Uses a temporary copy of B_ZNAKOVI plus a fake drawing whose content is text, so the
        ' grid has to handle a file with no readable preview.
        Dim mapa = Path.Combine(Path.GetTempPath(), "znakovi_test/")
        Directory.CreateDirectory(mapa)
        For Each f In Directory.GetFiles(samples & "B_ZNAKOVI", "*.dwg")
            File.Copy(f, mapa & Path.GetFileName(f), True)
        Next
        File.WriteAllText(mapa & "PZ_B00.dwg", "no preview")
        Putanja_Glavnog_Foldera = mapa
        popuni_datagrid()
        Dim g = mypalleteWD.DataGridView1
        ' Rows come out sorted by name, so the fake PZ_B00 is first and gets image 0.
        Assert.Equal({"PZ_B00", "PZ_B01", "PZ_B02"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(1).Value.ToString()))
        Assert.EndsWith("PZ_B02.dwg", mypalleteWD.ListBox1.Items(2).ToString())
        Assert.Equal(New Size(70, 70), imageListLarge.Images(1).Size)
        ' The file without a preview gets a picture whose centre has no blue, unlike the two real
        ' previews.
        Assert.Equal(0, CType(imageListLarge.Images(0), Bitmap).GetPixel(35, 35).B)
        ' B01 holds a BMP preview, B02 a PNG one: both blue inside.
        Assert.True(CType(imageListLarge.Images(1), Bitmap).GetPixel(35, 35).B > 150)
        Assert.True(CType(imageListLarge.Images(2), Bitmap).GetPixel(35, 35).B > 150)
    End Sub

    <Fact>
    Public Sub Category_buttons_refill_the_grid_and_recolour()
        ' Button7 switches to the H category and Button9 to the O category. The clicked button
        ' turns SkyBlue and the one that was active turns back to Yellow.
        mypalleteWD.Button7.PerformClick()
        Assert.Equal({"H01", "H02"}, LISTA_IME)
        Assert.Equal("PZ_H01", mypalleteWD.Label1.Text)
        Assert.Equal(Color.SkyBlue, mypalleteWD.Button7.BackColor)
        Assert.Equal(Color.Yellow, mypalleteWD.Button4.BackColor)
        mypalleteWD.Button9.PerformClick()
        Assert.Equal(2, mypalleteWD.DataGridView1.Rows.Count)
        Assert.Equal("PZ_O01", mypalleteWD.Label1.Text)
        ' In O the first row leaves all three text boxes empty.
        Assert.Equal("", mypalleteWD.TextBox1.Text & mypalleteWD.TextBox2.Text & mypalleteWD.TextBox3.Text)
    End Sub

    <Fact>
    Public Sub Selecting_a_row_shows_its_values_and_H_keeps_TextBox2()
        mypalleteWD.Button4.PerformClick()
        Odaberi(1)
        Assert.Equal("PZ_A02", mypalleteWD.Label1.Text)
        Assert.Equal(1, Index_reda)
        ' Row 1 of A (PZ_A02) fills 900, "1200,5" and an empty third box, and Index_reda follows
        ' the selected row.
        Assert.Equal({"900", "1200,5", ""}, {mypalleteWD.TextBox1.Text, mypalleteWD.TextBox2.Text, mypalleteWD.TextBox3.Text})
        mypalleteWD.Button7.PerformClick()
        Odaberi(1)
        ' In H, row 1 gives 3000 and 3, the second box being filled as well.
        Assert.Equal({"3000", "3"}, {mypalleteWD.TextBox1.Text, mypalleteWD.TextBox2.Text})
    End Sub

    <Fact>
    Public Sub Ubaci_places_the_sign_at_the_point_and_Escape_places_none()
        mypalleteWD.Button4.PerformClick()
        Odaberi(0)
        Dim prije = Crtez().Count
        ' The answer "10,20" is queued before the click. The click only sends a command, which
        ' Izvrsi("") then runs and which reads that answer as the insertion point.
        Odgovori("10,20")
        mypalleteWD.Button1.PerformClick()
        Program.Izvrsi("")
        Dim br = CType(Crtez().Last(), BlockReference)
        Assert.Equal(prije + 1, Crtez().Count)
        Assert.Equal(New Point3d(10, 20, 0), br.Position)
        Assert.Equal("OZNAKA=A01 OPIS=znak A01", Atributi(br))
        ' INSUNITS 6 means metres. It holds after a placed sign and again after a cancelled one.
        Assert.Equal(6, Core.Application.GetSystemVariable("INSUNITS"))
        ' With "Esc" as the answer no block is added, so the count stays one above the starting
        ' count.
        Odgovori("Esc")
        mypalleteWD.Button1.PerformClick()
        Program.Izvrsi("")
        Assert.Equal(prije + 1, Crtez().Count)
        Assert.Equal(6, Core.Application.GetSystemVariable("INSUNITS"))
    End Sub

    <Fact>
    Public Sub Pomoc_opens_the_help_and_Zatvori_closes_it()
        mypalleteWD.Button2.PerformClick()
        Dim pomoc = Application.OpenForms.OfType(Of Form_znakovi)().Single()
        Assert.Contains("Ubaci", pomoc.TextBox1.Text)
        pomoc.Button1.PerformClick()
        Assert.Empty(Application.OpenForms.OfType(Of Form_znakovi)())
    End Sub

    <Fact>
    Public Sub Form1_places_signs_along_the_axis_at_their_chainage()
        mypalleteWD.Button4.PerformClick()
        ' Button3 is clicked through its private handler and opens Form1 with the A category
        ' active.
        Klikni(mypalleteWD, "Button3")
        Dim f = Application.OpenForms.OfType(Of Form1)().Single()
        ' The three points and the closing empty answer draw the axis polyline
        ' (0,0)→(100,0)→(100,100).
        Odgovori("0,0", "100,0", "100,100", "")
        Klikni(f, "Button1")
        Dim os = CType(Crtez().Last(), Polyline)
        Assert.Equal(3, os.NumberOfVertices)
        ' Each row gives chainage, sign, side and facing, added as the item's text and its
        ' subitems.
        For Each red In {"120,A01,Desno,U smjeru", "260,A02,Lijevo,Suprotno", "100,A03,Desno,Prikljucak"}
            Dim p = red.Split(","c)
            f.ListView1.Items.Add(p(0)).SubItems.AddRange(p.Skip(1).ToArray())
        Next
        Dim prije = Crtez().Count
        ' The axis is chosen by giving its handle as the answer to the pick prompt.
        Odgovori(os.ObjectId.Handle.ToString("X"))
        f.Button2.PerformClick()
        Dim novi = Crtez().Skip(prije).ToList()
        Dim znakovi = novi.OfType(Of BlockReference)().ToList()
        ' Each of the three signs comes with one Line.
        Assert.Equal(3, novi.OfType(Of Line)().Count())
        Assert.Equal({"PZ_A01", "PZ_A02", "PZ_A03"}, znakovi.Select(Function(b) CType(b.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Name))
        ' 20 m along the first segment, 10 m to the right, facing the travel direction.
        Assert.True(znakovi(0).Position.IsEqualTo(New Point3d(20, -10, 0), New Tolerance(0.001, 0.001)))
        Assert.Equal(-Math.PI / 2, Math.IEEERemainder(znakovi(0).Rotation, 2 * Math.PI), 6)
        ' 60 m along the second segment, to the left, facing against it.
        Assert.True(znakovi(1).Position.IsEqualTo(New Point3d(90, 60, 0), New Tolerance(0.001, 0.001)))
        Assert.Equal(Math.PI, Math.Abs(Math.IEEERemainder(znakovi(1).Rotation, 2 * Math.PI)), 6)
        ' On the start chainage itself the offset grows by 2.
        Assert.True(znakovi(2).Position.IsEqualTo(New Point3d(0, -12, 0), New Tolerance(0.001, 0.001)))
        Assert.Equal("OZNAKA=A03 OPIS=znak A03", Atributi(znakovi(2)))
    End Sub

    <Fact>
    Public Sub Draw_order_puts_the_largest_hatch_at_the_bottom_and_outlines_on_top()
        Dim f As New Form1
        ' Inserts PZ_A03 directly at (5,5), rotated 0.5 rad, with no prompts.
        f.Insert_blok_konverzija(samples & "A_ZNAKOVI\PZ_A03.dwg", New Point3d(5, 5, 0), 0.5)
        Dim br = CType(Crtez().Last(), BlockReference)
        Assert.Equal(New Point3d(5, 5, 0), br.Position)
        Assert.Equal(0.5, br.Rotation, 9)
        Dim btr = CType(br.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord)
        Assert.Equal("PZ_A03", btr.Name)
        ' Both copies of the draw-order routine are checked against the same expected order. Each
        ' should return True for a block reference and False for an entity that is not one, here
        ' the first entity inside the block definition.
        For Each mijenjaj In New Func(Of ObjectId, Object)() {AddressOf UserControl1.mjenjaj_draworder, AddressOf Form1.mjenjaj_draworder}
            Assert.True(mijenjaj(br.ObjectId))
            Dim red = CType(btr.DrawOrderTableId.GetObject(OpenMode.ForRead), DrawOrderTable).Order.Select(Function(id) id.GetObject(OpenMode.ForRead))
            ' The expected order puts the hatches first, colours 7, 1 and 10, then the polyline
            ' and the line, with the two attribute definitions last.
            Assert.Equal({"Hatch7", "Hatch1", "Hatch10", "Polyline", "Line", "AttributeDefinition", "AttributeDefinition"},
                         red.Select(Function(e) e.GetType().Name & If(TypeOf e Is Hatch, CType(e, Hatch).ColorIndex.ToString(), "")))
            Assert.False(mijenjaj(btr.First()))
        Next
    End Sub
    ''' <summary>Answers Mono's file dialog as a user would: types the name and clicks Open.</summary>
    Private Shared Sub Uvezi(f As Form1, popis As String)
        ' ShowDialog blocks this thread but keeps pumping messages, so the timer fires inside the
        ' dialog. It stops itself first so it answers only once.
        Dim sat As New Timer With {.Interval = 200}
        AddHandler sat.Tick, Sub()
                                 sat.Stop()
                                 ' Reads private fields of Mono's FileDialog by reflection, to
                                 ' type into the name box and press Open.
                                 Dim polje = Function(ime As String) GetType(FileDialog).GetField(ime, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f.OpenFileDialog1)
                                 CType(polje("fileNameComboBox"), ComboBox).Text = popis
                                 CType(polje("openSaveButton"), Button).PerformClick()
                             End Sub
        sat.Start()
        Klikni(f, "Button5")
    End Sub

    <Fact>
    Public Sub Form1_imports_the_sign_list_chosen_in_the_file_dialog()
        Dim popis = Path.Combine(Path.GetTempPath(), "popis_test.csv")
        ' The file has collapsed runs of spaces, a blank line, a line without commas, a ".5" sign
        ' and a two-field row. The blank line and the line without commas give no item, ".5"
        ' becomes "0.5", and the short row is padded with empty fields.
        File.WriteAllText(popis, "120,A01,Desno,U    smjeru" & vbLf & vbLf & "bez zareza" & vbLf & "260,.5,Lijevo,Suprotno" & vbLf & "300,A02" & vbLf)
        Dim f As New Form1
        Uvezi(f, popis)
        ' A short row gets empty side and facing, which Button2 reads as the defaults.
        Assert.Equal({"120|A01|Desno|U smjeru", "260|0.5|Lijevo|Suprotno", "300|A02||"},
                     f.ListView1.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(x) x.Text))))
        ' A file that another program holds locked is not read, and the handler returns.
        Using zakljucano As New FileStream(popis, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            ' The FileStream with FileShare.None locks the file, so the second import cannot read
            ' it.
            Uvezi(f, popis)
        End Using
        ' The three items from the first import are gone, so the list is cleared even when the
        ' file cannot be read.
        Assert.Empty(f.ListView1.Items)
    End Sub
End Class
