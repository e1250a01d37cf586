' PowerPoint's plain stand-in, not PowerPoint: an Application with the Tools and Standard command
' bars and one presentation of titled or untitled slides, and a slide show that raises the
' events that an add-in handles.
Namespace Microsoft.Office.Interop.PowerPoint
    Public Enum PpSlideShowRangeType
        ppShowSlideRange = 2
    End Enum

    Public Class Application
        Public Event SlideShowBegin(ByVal Wn As SlideShowWindow)
        Public Event SlideShowNextSlide(ByVal Wn As SlideShowWindow)
        Public Event SlideShowEnd(ByVal Pres As Presentation)
        Public ReadOnly Property CommandBars As New Microsoft.Office.Core.CommandBars("Tools", "Standard")
        Public ReadOnly Property ActivePresentation As Presentation

        ''' <summary>One slide a title, Nothing or "" for a slide without one; slide 1 is selected.</summary>
        Public Sub New(ByVal titles As IEnumerable(Of String))
            ActivePresentation = New Presentation(Me, titles)
        End Sub

        Public ReadOnly Property Windows As DocumentWindows
            Get
                Return ActivePresentation.Windows
            End Get
        End Property

        Friend Sub RaiseSlideShowBegin(ByVal Wn As SlideShowWindow)
            RaiseEvent SlideShowBegin(Wn)
        End Sub

        Friend Sub RaiseSlideShowNextSlide(ByVal Wn As SlideShowWindow)
            RaiseEvent SlideShowNextSlide(Wn)
        End Sub

        Friend Sub RaiseSlideShowEnd(ByVal Pres As Presentation)
            RaiseEvent SlideShowEnd(Pres)
        End Sub
    End Class

    Public Class Presentation
        Public ReadOnly Property Slides As New Slides
        Public ReadOnly Property Windows As New DocumentWindows
        Public ReadOnly Property SlideShowSettings As New SlideShowSettings With {.Presentation = Me}
        ''' <summary>The running show, or Nothing.</summary>
        Public Property SlideShowWindow As SlideShowWindow
        Friend ReadOnly Application As Application

        Friend Sub New(ByVal app As Application, ByVal titles As IEnumerable(Of String))
            Application = app
            For Each title In titles
                Slides.items.Add(New Slide(Slides.Count + 1, title))
            Next
            Windows(1).Selection.SlideRange = Slides(1)
        End Sub
    End Class

    Public Class DocumentWindows
        Private ReadOnly items() As DocumentWindow = {New DocumentWindow}

        Default Public ReadOnly Property Item(ByVal index As Integer) As DocumentWindow
            Get
                Return items(index - 1)
            End Get
        End Property
    End Class

    Public Class DocumentWindow
        Public ReadOnly Property Selection As New Selection
    End Class

    Public Class Selection
        Public Property SlideRange As Slide
    End Class

    Public Class Slides
        Friend ReadOnly items As New List(Of Slide)

        Default Public ReadOnly Property Item(ByVal index As Integer) As Slide
            Get
                Return items(index - 1)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
    End Class

    Public Class Slide
        Public ReadOnly Property SlideNumber As Integer
        Public ReadOnly Property Shapes As New Shapes

        Friend Sub New(ByVal number As Integer, ByVal title As String)
            SlideNumber = number
            ' HasTitle is a Boolean here, set from whether the title is Nothing or empty, whereas
            ' PowerPoint's Shapes.HasTitle gives an MsoTriState.
            Shapes.HasTitle = title <> ""
            Shapes.Title.TextFrame.TextRange.Text = title
        End Sub
    End Class

    Public Class Shapes
        Public Property HasTitle As Boolean
        Public ReadOnly Property Title As New Shape
    End Class

    Public Class Shape
        Public ReadOnly Property TextFrame As New TextFrame
    End Class

    Public Class TextFrame
        Public ReadOnly Property TextRange As New TextRange
    End Class

    Public Class TextRange
        Public Property Text As String
    End Class

    Public Class SlideShowSettings
        Friend Presentation As Presentation
        Public Property RangeType As PpSlideShowRangeType
        Public Property StartingSlide As Integer
        Public Property EndingSlide As Integer

        ''' <summary>Shows StartingSlide to EndingSlide: raises SlideShowBegin, then SlideShowNextSlide for the first slide.</summary>
        Public Function Run() As SlideShowWindow
            ' RangeType is ignored, and the show covers StartingSlide to EndingSlide as they
            ' stand, whereas PowerPoint uses those two only when RangeType is ppShowSlideRange.
            Dim Wn As New SlideShowWindow(Presentation, StartingSlide, EndingSlide)
            Presentation.SlideShowWindow = Wn
            Presentation.Application.RaiseSlideShowBegin(Wn)
            Presentation.Application.RaiseSlideShowNextSlide(Wn)
            Return Wn
        End Function
    End Class

    Public Class SlideShowWindow
        Public ReadOnly Property Application As Application
        Public ReadOnly Property View As SlideShowView

        Friend Sub New(ByVal pres As Presentation, ByVal first As Integer, ByVal last As Integer)
            Application = pres.Application
            View = New SlideShowView With {.Window = Me, .Presentation = pres, .First = first, .Last = last}
        End Sub
    End Class

    Public Class SlideShowView
        Friend Window As SlideShowWindow
        Friend Presentation As Presentation
        Friend First, Last As Integer
        ''' <summary>Counted from 1 within the show.</summary>
        Public ReadOnly Property CurrentShowPosition As Integer = 1

        Public ReadOnly Property Slide As Slide
            Get
                Return Presentation.Slides(First + CurrentShowPosition - 1)
            End Get
        End Property

        ''' <summary>Goes to the next slide; past the last one the show ends.</summary>
        Public Sub [Next]()
            If First + CurrentShowPosition > Last Then
                [Exit]()
            Else
                _CurrentShowPosition += 1
                Window.Application.RaiseSlideShowNextSlide(Window)
            End If
        End Sub

        Public Sub [Exit]()
            Presentation.SlideShowWindow = Nothing
            Window.Application.RaiseSlideShowEnd(Presentation)
        End Sub
    End Class
End Namespace
