' Host stand-in: does the CAD host's part for the add-in. A main window; the built Znakovi.dll
' loaded and each CommandMethod registered by name; commands typed on standard input run on the UI
' thread, as does what Document.SendStringToExecute sends; prompts take the next input lines; after
' each command the drawing's entities are printed.
Imports System.Collections.Concurrent
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Runtime
Imports Core = Autodesk.AutoCAD.ApplicationServices.Core

''' <summary>
''' Runs the add-in on a main window with a 100 ms timer on the UI thread. A background thread puts
''' each standard-input line into one blocking queue, which both the timer and Editor.ReadLine read
''' from, so a prompt inside a running command takes the next typed line. The zauzet flag keeps the
''' timer from starting another command meanwhile. AutoCAD does not print the drawing after each
''' command.
''' </summary>
Public Module Program
    Private ReadOnly ulaz As New BlockingCollection(Of String)
    Private ReadOnly naredbe As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)
    Private zauzet As Boolean

    Public Sub Main(args As String())
        Dim glavni As New Form With {.Text = "Host", .Size = New Size(1100, 850)}
        Pokreni(glavni, If(args.Length > 0, args(0), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Znakovi.dll")))
        Editor.ReadLine = Function()
                              Dim red As String = Nothing
                              Return If(ulaz.TryTake(red, Threading.Timeout.Infinite), red, Nothing)
                          End Function
        Dim citac As New Threading.Thread(Sub()
                                              Dim red = Console.ReadLine()
                                              Do While red IsNot Nothing
                                                  ulaz.Add(red)
                                                  red = Console.ReadLine()
                                              Loop
                                              ulaz.CompleteAdding()
                                          End Sub) With {.IsBackground = True}
        citac.Start()
        Dim sat As New Timer With {.Interval = 100}
        AddHandler sat.Tick, Sub()
                                 If zauzet Then Return
                                 Dim red As String = Nothing
                                 If ulaz.TryTake(red) Then
                                     Izvrsi(red)
                                 ElseIf Core.Application.DocumentManager.MdiActiveDocument.Sent.Count > 0 Then
                                     Izvrsi("")
                                 ElseIf ulaz.IsCompleted Then
                                     glavni.Close()
                                 End If
                             End Sub
        sat.Start()
        Console.WriteLine("Command:")
        Application.Run(glavni)
    End Sub

    ''' <summary>Makes the main window the host's and registers the add-in's commands.</summary>
    Public Sub Pokreni(glavni As Form, dodatak As String)
        Core.Application.MainWindow = glavni
        For Each tip In Assembly.LoadFrom(dodatak).GetTypes()
            For Each m In tip.GetMethods(BindingFlags.Public Or BindingFlags.Static)
                Dim a = m.GetCustomAttribute(Of CommandMethodAttribute)()
                If a IsNot Nothing Then naredbe(a.GlobalName) = m
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs the commands of a command line (a space ends a command, as in the host), then what
    ''' they sent with SendStringToExecute, and prints the drawing.
    ''' </summary>
    Public Sub Izvrsi(red As String)
        zauzet = True
        Dim poslano = Core.Application.DocumentManager.MdiActiveDocument.Sent
        Dim redom As New Queue(Of String)
        Do
            ' Escape is dropped here as a plain separator, while in AutoCAD an escape character
            ' sent to the command line cancels the running command.
            For Each rijec In red.Split({" "c, ChrW(27)}, StringSplitOptions.RemoveEmptyEntries)
                redom.Enqueue(rijec)
            Next
            red = ""
            If redom.Count = 0 Then
                If poslano.Count = 0 Then Exit Do
                red = poslano.Dequeue()
                Continue Do
            End If
            Dim naredba = redom.Dequeue()
            Try
                If naredbe.ContainsKey(naredba) Then
                    naredbe(naredba).Invoke(Nothing, Nothing)
                Else
                    Console.WriteLine("Unknown command """ & naredba & """.")
                End If
            Catch ex As TargetInvocationException
                Console.WriteLine(ex.InnerException.ToString())
            End Try
        Loop
        Ispisi()
        zauzet = False
    End Sub

    Private Function T(p As Autodesk.AutoCAD.Geometry.Point3d) As String
        Return String.Format(CultureInfo.InvariantCulture, "({0:0.###},{1:0.###},{2:0.###})", p.X, p.Y, p.Z)
    End Function

    ''' <summary>Prints model space: type, handle, position, rotation, block name, attributes.</summary>
    Public Sub Ispisi()
        Dim db = Core.Application.DocumentManager.MdiActiveDocument.Database
        For Each id In CType(db.CurrentSpaceId.GetObject(OpenMode.ForRead), BlockTableRecord)
            Dim e = id.GetObject(OpenMode.ForRead)
            Dim opis = e.GetType().Name & " " & id.Handle.ToString("X")
            If TypeOf e Is Line Then
                opis &= " " & T(CType(e, Line).StartPoint) & " " & T(CType(e, Line).EndPoint)
            ElseIf TypeOf e Is Polyline Then
                Dim pl = CType(e, Polyline)
                For i = 0 To pl.NumberOfVertices - 1
                    opis &= String.Format(CultureInfo.InvariantCulture, " ({0:0.###},{1:0.###})", pl.GetPoint2dAt(i).X, pl.GetPoint2dAt(i).Y)
                Next
            ElseIf TypeOf e Is BlockReference Then
                Dim br = CType(e, BlockReference)
                opis &= " " & T(br.Position) & String.Format(CultureInfo.InvariantCulture, " rot {0:0.##}", br.Rotation * 180 / Math.PI) &
                    " block " & CType(br.BlockTableRecord.GetObject(OpenMode.ForRead), BlockTableRecord).Name
                For Each a In br.AttributeCollection
                    Dim att = CType(a.GetObject(OpenMode.ForRead), AttributeReference)
                    opis &= " " & att.Tag & "=" & att.TextString
                Next
            End If
            Console.WriteLine(opis)
        Next
        Console.WriteLine("Command:")
    End Sub
End Module
