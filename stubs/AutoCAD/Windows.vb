' Stand-in for the host's Autodesk.AutoCAD.Windows: a palette set is a panel docked at the left of
' the host's main window (or its own window where there is none), widened by dragging its edge.
Imports System.Drawing
Imports System.Windows.Forms

Namespace Autodesk.AutoCAD.Windows
    <Flags>
    Public Enum DockSides
        None = 0
        Left = &H1000
    End Enum

    Public Class PaletteSet
        Private ReadOnly panel As New Panel With {.Dock = DockStyle.Left, .AutoScroll = True}
        Public ReadOnly Name As String
        Public Property Dock As DockSides
        Public Property DockEnabled As DockSides
        Public Property MinimumSize As Size

        Public Sub New(name As String, id As Guid)
            Me.Name = name
        End Sub

        Public Property Size As Size
            Get
                Return panel.Size
            End Get
            Set(value As Size)
                panel.Size = value
            End Set
        End Property

        Public Sub Add(name As String, control As Control)
            panel.Controls.Add(control)
        End Sub

        Public Property Visible As Boolean
            Get
                Return panel.Visible AndAlso panel.Parent IsNot Nothing
            End Get
            Set(value As Boolean)
                If value AndAlso panel.Parent Is Nothing Then
                    Dim host As Form = ApplicationServices.Core.Application.MainWindow
                    If host Is Nothing Then host = New Form With {.Text = Name}
                    host.Controls.Add(New Splitter With {.Dock = DockStyle.Left})
                    host.Controls.Add(panel)
                    host.Show()
                End If
                panel.Visible = value
            End Set
        End Property
    End Class
End Namespace
