' Defines ZNAKOVICP, which builds the sign palette once, reloads the sign dimension table into the
' shared lists on every run and shows the first sign's values, and ZNAKOVICP1, which places a sign
' only while the palette is shown. Later runs reuse the palette kept in m_ps.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.Windows

Imports Microsoft.Win32
Public Class NAREDBE
    Friend Shared m_ps As PaletteSet = Nothing

    <CommandMethod("ZNAKOVICP")>
    Public Shared Sub ZNAKOVICP()

        ' Cleared on each run so that reloading the CSV does not append duplicate entries.
        LISTA_IME.Clear()
        LISTA_A.Clear()
        LISTA_B.Clear()
        LISTA_C.Clear()

        If m_ps Is Nothing Then

            Err.Number = 0
            ' The registry value is joined directly with the subfolder name, so it must already
            ' end with a path separator.
            Putanja_Glavnog_Foldera = Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing)
            Putanja_Glavnog_Foldera = Putanja_Glavnog_Foldera + "A_ZNAKOVI\"
            imageListLarge.ImageSize = New System.Drawing.Size(70, 70)
            ' A fixed GUID identifies the palette set, which lets the host keep its docked layout
            ' between sessions.
            Dim id_paleta As Guid = New Guid("56A95709-3766-46BB-8A86-7D3CC971CEFA")
            m_ps = New PaletteSet("ZNAKOVI", id_paleta)
            m_ps.Size = New Drawing.Size(228, 630)
            m_ps.MinimumSize = New Drawing.Size(230, 630)
            m_ps.Dock = DockSides.Left
            m_ps.DockEnabled = DockSides.Left
            m_ps.Dock = DockSides.Left
            m_ps.Size = New Drawing.Size(228, 630)
            m_ps.Add("ZNAKOVI Palette", mypalleteWD)
            m_ps.Visible = True
            m_ps.Dock = DockSides.Left
            Call popuni_datagrid()
        Else
            m_ps.Visible = True
            m_ps.Dock = DockSides.Left
            ' A category button may have pointed the folder elsewhere: the first category is
            ' loaded again, as on the first run.
            Putanja_Glavnog_Foldera = Registry.GetValue("HKEY_CURRENT_USER\Software\Znakovi", "Putanja", Nothing) + "A_ZNAKOVI\"
            Call popuni_datagrid()
        End If

        Dim putanja1 As String
        putanja1 = Putanja_Glavnog_Foldera + "A_ZNAKOVI.csv"
        Dim objReader As IO.StreamReader
        objReader = IO.File.OpenText(putanja1)

        Dim _Line As String

        Do While (objReader.Peek() >= 0)
            _Line = objReader.ReadLine

            ' Lines with no comma are skipped; on any other line fields 0 to 3 are read, and
            ' those missing at the end read as empty.
            If InStr(1, _Line, ",") = 0 Then
            Else

                Dim PARAMETRI() As String = (_Line & ",,,").Split(",") ' dijeli string u polja

                If PARAMETRI(1) = "" Then PARAMETRI(1) = "0"
                If PARAMETRI(2) = "" Then PARAMETRI(2) = "0"
                If PARAMETRI(3) = "" Then PARAMETRI(3) = "0"
                ' Commas separate fields, so a decimal comma is written as $ in the file: "2$5"
                ' becomes "2,5".
                PARAMETRI(1) = PARAMETRI(1).Replace("$", ",")
                PARAMETRI(2) = PARAMETRI(2).Replace("$", ",")
                PARAMETRI(3) = PARAMETRI(3).Replace("$", ",")

                LISTA_IME.Add(PARAMETRI(0))
                LISTA_A.Add(PARAMETRI(1))
                LISTA_B.Add(PARAMETRI(2))
                LISTA_C.Add(PARAMETRI(3))
            End If

        Loop
        objReader.Close()


        ' Shows the first sign's dimensions; the "0" placeholders for empty fields appear as blank
        ' boxes.
        mypalleteWD.TextBox1.Text = LISTA_A.Item(0)
        mypalleteWD.TextBox2.Text = LISTA_B.Item(0)
        mypalleteWD.TextBox3.Text = LISTA_C.Item(0)
        mypalleteWD.Label1.Text = mypalleteWD.DataGridView1.Rows(0).Cells(1).Value.ToString()
        If mypalleteWD.TextBox1.Text = "0" Then mypalleteWD.TextBox1.Text = ""
        If mypalleteWD.TextBox2.Text = "0" Then mypalleteWD.TextBox2.Text = ""
        If mypalleteWD.TextBox3.Text = "0" Then mypalleteWD.TextBox3.Text = ""

        mypalleteWD.Button4.BackColor = Color.SkyBlue
        mypalleteWD.Button5.BackColor = Color.Yellow
        mypalleteWD.Button6.BackColor = Color.Yellow
        mypalleteWD.Button7.BackColor = Color.Yellow
        mypalleteWD.Button8.BackColor = Color.Yellow
        mypalleteWD.Button9.BackColor = Color.Yellow

    End Sub
    <CommandMethod("ZNAKOVICP1")>
    Public Shared Sub ZNAKOVICP1()

        ' Does nothing until ZNAKOVICP has created the palette, nor while it is hidden.
        If m_ps IsNot Nothing AndAlso m_ps.Visible Then
            UserControl1.crtaj_blok()
        End If

    End Sub


End Class
