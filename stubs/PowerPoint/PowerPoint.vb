' Stand-in for PowerPoint and its automation object "PowerPoint.Application".
' This assembly is named POWERPNT. Started, it is the PowerPoint program, a process named POWERPNT
' (NamedProcess) holding one open presentation: the slide titles in the text file given as its
' argument, one a line, else five slides "Slide 1" to "Slide 5"; and its slide show, running or
' not, at a slide. It answers one request line a connection on loopback port
' AIRMOUSE_POWERPOINT_PORT (default 48113): STATE, RUN, NEXT, PREV, EXIT (each answers "running
' (1 or 0), slide (0 when not running), slide count", tab separated) and TITLE n.
' In AirMouse's folder, VB's CreateObject("PowerPoint.Application") finds the Application class
' here by its ProgId: the members clsPowerpointInterface calls, late bound, each asking the
' running program.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Runtime.InteropServices

Namespace PowerPointStandIn

    Friend Module Program

        Private slides As New List(Of String)
        Private running As Boolean
        Private position As Integer

        Sub Main(ByVal args As String())
            NamedProcess.runAs("POWERPNT", args)
            If args.Length > 0 Then
                slides.AddRange(File.ReadAllLines(args(0)).Where(Function(line) line.Trim() <> ""))
            Else
                For i As Integer = 1 To 5
                    slides.Add("Slide " & i)
                Next
            End If
            Dim port As Integer = portFor()
            Console.WriteLine("POWERPNT stand-in on port " & port & " with " & slides.Count & " slides")
            LineServer.serve(port, AddressOf answer)
        End Sub

        Friend Function portFor() As Integer
            Return LineServer.portFor("AIRMOUSE_POWERPOINT_PORT", 48113)
        End Function

        Private Function answer(ByVal request As String) As String
            Dim words As String() = request.Trim().Split(" "c)
            Select Case words(0).ToUpper()
                Case "TITLE"
                    Return slides(CInt(words(1)) - 1)
                Case "RUN"
                    running = True
                    position = 1
                Case "NEXT"
                    If running AndAlso position < slides.Count Then position += 1
                Case "PREV"
                    If running AndAlso position > 1 Then position -= 1
                Case "EXIT"
                    running = False
                    position = 0
            End Select
            If words(0).ToUpper() <> "STATE" Then
                Console.WriteLine("POWERPNT: " & If(running, "slide show at slide " & position & " of " & slides.Count, "no slide show"))
            End If
            Return If(running, "1", "0") & vbTab & position & vbTab & slides.Count
        End Function

        ''' <summary>The program's answer as fields: running, slide, slide count.</summary>
        Friend Function state(Optional ByVal request As String = "STATE") As String()
            Return LineServer.ask(portFor(), request).Split(vbTab)
        End Function

    End Module

    <ProgId("PowerPoint.Application")>
    Public Class Application

        Public ReadOnly Property ActivePresentation As Presentation
            Get
                Return New Presentation()
            End Get
        End Property

        Public ReadOnly Property SlideShowWindows As SlideShowWindows
            Get
                Return New SlideShowWindows()
            End Get
        End Property

    End Class

    Public Class Presentation

        Public ReadOnly Property Slides As Slides
            Get
                Return New Slides()
            End Get
        End Property

        Public ReadOnly Property SlideShowSettings As SlideShowSettings
            Get
                Return New SlideShowSettings()
            End Get
        End Property

    End Class

    Public Class Slides

        Public ReadOnly Property Count As Integer
            Get
                Return CInt(Program.state()(2))
            End Get
        End Property

        ''' <summary>Indexed from 1.</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Slide
            Get
                Return New Slide(index)
            End Get
        End Property

    End Class

    Public Class Slide

        Private ReadOnly index As Integer

        Friend Sub New(ByVal slideIndex As Integer)
            index = slideIndex
        End Sub

        ''' <summary>Saves a picture of the slide (its title) as JPG, else PNG.</summary>
        Public Sub Export(ByVal FileName As String, ByVal FilterName As String)
            Dim title As String = LineServer.ask(Program.portFor(), "TITLE " & index)
            Using picture As New Bitmap(640, 480)
                Using g As Graphics = Graphics.FromImage(picture)
                    g.Clear(Color.White)
                    g.DrawString(title, New Font(FontFamily.GenericSansSerif, 32), Brushes.Black, 40, 200)
                End Using
                picture.Save(FileName, If(FilterName.ToUpper() = "JPG", ImageFormat.Jpeg, ImageFormat.Png))
            End Using
        End Sub

    End Class

    Public Class SlideShowSettings

        Public Sub Run()
            Program.state("RUN")
        End Sub

    End Class

    Public Class SlideShowWindows

        ''' <summary>1 while the slide show runs, else 0.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return CInt(Program.state()(0))
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SlideShowWindow
            Get
                Return New SlideShowWindow()
            End Get
        End Property

    End Class

    Public Class SlideShowWindow

        Public ReadOnly Property View As SlideShowView
            Get
                Return New SlideShowView()
            End Get
        End Property

    End Class

    Public Class SlideShowView

        Public ReadOnly Property CurrentShowPosition As Integer
            Get
                Return CInt(Program.state()(1))
            End Get
        End Property

        Public Sub [Next]()
            Program.state("NEXT")
        End Sub

        Public Sub Previous()
            Program.state("PREV")
        End Sub

        Public Sub [Exit]()
            Program.state("EXIT")
        End Sub

    End Class

End Namespace
