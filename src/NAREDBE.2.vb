' Two AutoCAD commands share one palette set kept in a shared field. The first builds it once,
' after reading a folder path from a COM object, and later only shows it again. The second draws a
' block only while that palette is visible.
Imports Autodesk.AutoCAD.Windows
Imports Autodesk.AutoCAD.ApplicationServices
Public Class NAREDBE
 Friend Shared m_ps As PaletteSet = Nothing

<Autodesk.AutoCAD.Runtime.CommandMethod("ZNAKOVICP")> _
Public Shared Sub ZNAKOVICP()
    
        On Error Resume Next
    If m_ps Is Nothing Then
                Err.Number = 0
                Dim objApp As Object
                objApp = CreateObject("CP_Znakovi.klasa_znakovi")
                Putanja_Glavnog_Foldera = objApp.Mjesto

                ' Under On Error Resume Next, a failed CreateObject or property read leaves
                ' Err.Number nonzero, so no palette is created and the next run retries.
                If Err.Number <> 0 Then
                    MsgBox("Nepotpuna instalacija aplikacije", vbOKOnly, "Prometni znakovi")

                    Err.Number = 0
                    Exit Sub
                End If

        imageListLarge.ImageSize = New System.Drawing.Size(70, 70)

        m_ps = New PaletteSet("ZNAKOVI")
        With m_ps
            .Size = New System.Drawing.Size(228, 630)
            .MinimumSize = New System.Drawing.Size(230, 630)
        End With

        m_ps.Dock = DockSides.None
        m_ps.DockEnabled = DockSides.None
        m_ps.Dock = DockSides.Left
        m_ps.Size = New System.Drawing.Size(228, 630)
        m_ps.Add("ZNAKOVI Palette", mypalleteWD)

        m_ps.KeepFocus = True
        m_ps.Visible = True
        popuni_datagrid()
		
		Else
        m_ps.Visible = True

    End If
End Sub
<Autodesk.AutoCAD.Runtime.CommandMethod("ZNAKOVICP1")> _
Public Shared Sub ZNAKOVICP1()
        On Error Resume Next
        ' AndAlso skips reading Visible when no palette has been built yet.
        If m_ps IsNot Nothing AndAlso m_ps.Visible = True Then
        UserControl1.CRTAJ_BLOK()
        End If
    End Sub
End Class
