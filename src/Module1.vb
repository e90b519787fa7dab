' Holds state shared across the add-in: parallel sign lists filled from the CSV, the single
' palette control with its image list, the jig's last point and status flag, and angle constants
' in radians. The helper functions take no shared state except popuni_datagrid, which resets the
' palette and refills it from the main folder.
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry
Imports System.Collections.Generic
Imports System.Security.Cryptography
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk

Module Module1
    Public Index_reda As Integer
    ''' <summary>
    ''' Set by insertBlock.Sampler: 1 after a sample that moved the block, 0 after a cancelled
    ''' prompt.
    ''' </summary>
    Public identifikator As Integer
    Public ins_TOCKA As Point3d
    ''' <summary>
    ''' LISTA_IME, LISTA_A, LISTA_B and LISTA_C are parallel: entry i of each comes from the same
    ''' CSV line.
    ''' </summary>
    Public LISTA_IME As New List(Of String)()
    Public LISTA_A As New List(Of String)()
    Public LISTA_B As New List(Of String)()
    Public LISTA_C As New List(Of String)()
    Public mypalleteWD As UserControl1 = New UserControl1
    Public imageListLarge As New ImageList
    Public Putanja_Glavnog_Foldera As String

    ''' <summary>
    ''' Angles in radians named by degrees; kut90 is π/2.
    ''' </summary>
    Public kut270 As Double = 4.7123889804
    Public kut180 As Double = 3.1415926536
    Public kut90 As Double = 1.5707963268
    Public kut0 As Double = 0
    Public kut45 As Double = 0.7853981634
    Public kut360 As Double = 6.2831853072
    Public kut225 As Double = 3.926990817
    Public kut135 As Double = 2.3561944902
    Public kut315 As Double = 5.4977871438
    Public pub_ID As ObjectId
    Public pt1_Global As Point2d
    Public pt2_Global As Point2d

    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="SetFocus", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Public Function SetFocus(ByVal hWnd As IntPtr) As IntPtr
    End Function

    ''' <summary>
    ''' Offsets the point by dDist along direction dAng in the XY plane and keeps Z; from (0,0,0)
    ''' with kut90 and 5 it gives about (0,5,0).
    ''' </summary>
    Public Function PolarPoint(ByVal pPt As Point3d, ByVal dAng As Double, ByVal dDist As Double)
        Return (New Point3d(pPt.X + dDist * Math.Cos(dAng), pPt.Y + dDist * Math.Sin(dAng), pPt.Z))
    End Function
    ''' <summary>
    ''' Longest runs are replaced first: nine spaces become two after the eight-space pass, then one
    ''' after the two-space pass.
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
    Public Sub popuni_datagrid()
        On Error Resume Next
        imageListLarge.Images.Clear()
        mypalleteWD.DataGridView1.Rows.Clear()
        ' Row height of 70 pixels matches the 70×70 images set on imageListLarge.
        mypalleteWD.DataGridView1.RowTemplate.Height = 70
        mypalleteWD.ListBox1.Items.Clear()

        ' A file path leaves the palette empty; a path that does not exist adds nothing either.
        If System.IO.File.Exists(Putanja_Glavnog_Foldera) Then
            Exit Sub
        ElseIf System.IO.Directory.Exists(Putanja_Glavnog_Foldera) Then
            Call ThumbnailReader.ProcessDirectory(Putanja_Glavnog_Foldera)
        End If

    End Sub
End Module
