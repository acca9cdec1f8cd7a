' Extends a DockPanel with PanelHeight and PanelWidth dependency properties that mirror its
' rendered size, so other elements can bind to them. The values are copied from ActualHeight and
' ActualWidth at construction and again on every size change.
Imports System.Windows
Imports System.Windows.Controls

'a DockPanel with Panel Height and Panel width properties
Public Class DockPanelEx
    Inherits DockPanel

    Public Shared ReadOnly PanelHeightProperty As DependencyProperty =
        DependencyProperty.Register("PanelHeight",
            GetType(Double),
            GetType(DockPanelEx),
            New PropertyMetadata(Nothing))

    Public Shared ReadOnly PanelWidthProperty As DependencyProperty =
        DependencyProperty.Register("PanelWidth",
            GetType(Double),
            GetType(DockPanelEx),
            New PropertyMetadata(Nothing))

    Public Sub New()
        MyBase.New()
        ' ActualHeight and ActualWidth are 0 before the first layout pass, so both properties
        ' start at 0 until SizeChanged fires.
        PanelHeight = MyBase.ActualHeight
        PanelWidth = MyBase.ActualWidth
    End Sub

    Private Sub DockPanelEx_SizeChanged(sender As Object, e As SizeChangedEventArgs) Handles Me.SizeChanged

        ' A value assigned from outside is overwritten here on the next resize.
        PanelHeight = MyBase.ActualHeight
        PanelWidth = MyBase.ActualWidth

    End Sub
    Public Property PanelHeight As Double
        Get
            Return GetValue(PanelHeightProperty)

        End Get
        Set(value As Double)
            SetValue(PanelHeightProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

    Public Property PanelWidth As Double
        Get
            Return GetValue(PanelWidthProperty)

        End Get
        Set(value As Double)
            SetValue(PanelWidthProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

End Class
