' Stand-in for Office's command bars (Microsoft.Office.Core), not Office itself: bars found by
' name, their controls, and buttons that a host presses with Execute.
Namespace Microsoft.Office.Core
    Public Enum MsoControlType
        msoControlButton = 1
    End Enum

    Public Enum MsoButtonStyle
        msoButtonCaption = 2
    End Enum

    Public Class CommandBars
        Friend ReadOnly bars As New List(Of CommandBar)

        Public Sub New(ByVal ParamArray names() As String)
            For Each name In names
                bars.Add(New CommandBar(Me, name))
            Next
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As CommandBar
            Get
                Return bars.Find(Function(bar) bar.Name = name)
            End Get
        End Property
    End Class

    Public Class CommandBar
        Public ReadOnly Property Name As String
        Public ReadOnly Property Controls As CommandBarControls
        Friend ReadOnly Parent As CommandBars

        Friend Sub New(ByVal parent As CommandBars, ByVal name As String)
            Me.Parent = parent
            Me.Name = name
            Controls = New CommandBarControls With {.Bar = Me}
        End Sub
    End Class

    Public Class CommandBarControls
        Implements IEnumerable
        Friend ReadOnly items As New List(Of CommandBarControl)
        Friend Bar As CommandBar

        ''' <summary>The first control with this caption, or Nothing.</summary>
        Default Public ReadOnly Property Item(ByVal caption As String) As CommandBarControl
            Get
                Return items.Find(Function(control) control.Caption = caption)
            End Get
        End Property

        Public Function Add(ByVal Type As MsoControlType) As CommandBarControl
            Dim button As New CommandBarButton With {.Bar = Bar}
            items.Add(button)
            Return button
        End Function

        ''' <summary>Walks a copy, so that a control deleted inside a For Each does not break the loop.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class CommandBarControl
        Public Property Caption As String
        Public Property Tag As String
        Public Property Visible As Boolean
        Friend Bar As CommandBar

        ''' <summary>Takes the control off its bar.</summary>
        Public Sub Delete()
            Bar.Controls.items.Remove(Me)
        End Sub

        ''' <summary>As in Office, pressing a control raises Click on every button that shares its Tag.</summary>
        Public Sub Execute()
            For Each button In Bar.Parent.bars.SelectMany(Function(other) other.Controls.items).OfType(Of CommandBarButton)().Where(Function(other) other.Tag = Tag).ToArray()
                button.RaiseClick()
            Next
        End Sub
    End Class

    Public Class CommandBarButton
        Inherits CommandBarControl
        Public Event Click(ByVal Ctrl As CommandBarButton, ByRef CancelDefault As Boolean)
        Public Property Style As MsoButtonStyle
        Public Property OnAction As String

        Friend Sub RaiseClick()
            RaiseEvent Click(Me, False)
        End Sub
    End Class
End Namespace
