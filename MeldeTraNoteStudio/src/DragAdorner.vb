' Draws a semi-transparent, templated copy of dragged data in the adorner layer above an element.
' The constructor adds the adorner to the layer. UpdatePosition stores offsets and asks the layer
' to update, and GetDesiredTransform then applies those offsets. Destroy removes the adorner from
' the layer.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Controls

Public Class DragAdorner : Inherits Adorner

    ' ##################
    ' # PRIVATE FIELDS #
    ' ##################

    Private mContentPresenter As ContentPresenter
    Private mAdornerLayer As AdornerLayer
    Private mLeftOffset As Double
    Private mTopOffset As Double

    Public Sub New(data As Object, dataTemplate As DataTemplate, adornedElement As UIElement, adornerLayer As AdornerLayer)
        MyBase.New(adornedElement)
        mAdornerLayer = adornerLayer
        ' An opacity of 0.75 keeps the content underneath partly visible while dragging.
        mContentPresenter = New ContentPresenter() With {.Content = data, .ContentTemplate = dataTemplate, .Opacity = 0.75}
        mAdornerLayer.Add(Me)
    End Sub

    Protected Overrides Function MeasureOverride(constraint As Size) As Size
        mContentPresenter.Measure(constraint)
        Return mContentPresenter.DesiredSize
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        mContentPresenter.Arrange(New Rect(finalSize))
        Return finalSize
    End Function

    Protected Overrides Function GetVisualChild(index As Integer) As Visual
        ' There is only one visual child, so the index is ignored; VisualChildrenCount returns 1
        ' to match.
        Return mContentPresenter
    End Function

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return 1
        End Get
    End Property

    Public Sub UpdatePosition(left As Double, top As Double)
        mLeftOffset = left
        mTopOffset = top
        If mAdornerLayer IsNot Nothing Then
            ' Updating the layer makes it ask GetDesiredTransform again, which applies the new
            ' offsets.
            mAdornerLayer.Update(AdornedElement)
        End If
    End Sub

    Public Overrides Function GetDesiredTransform(transform As GeneralTransform) As GeneralTransform
        Dim result As New GeneralTransformGroup()
        result.Children.Add(MyBase.GetDesiredTransform(transform))
        ' The translation is added after the base transform, so offsets are measured from the
        ' adorned element. For example, (10, 20) shifts the preview 10 right and 20 down.
        result.Children.Add(New TranslateTransform(mLeftOffset, mTopOffset))
        Return result
    End Function

    Public Sub Destroy()
        mAdornerLayer.Remove(Me)
    End Sub

End Class
