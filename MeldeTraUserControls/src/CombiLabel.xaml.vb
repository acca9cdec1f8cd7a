' Holds the settings for a two-part label as WPF dependency properties so the XAML side can bind
' to them: two text values, each with its own foreground brush, plus one font weight, one font
' size and one horizontal content alignment. Every CLR property is a thin wrapper that reads and
' writes its registered dependency property and echoes each new value to the debug output.
Imports System.Windows
Imports System.Windows.Media

'use to bind stack panel fontweight
''note: the label displayed is not of type label.

Public Class CombiLabelPanel
#Region "DependencyProperties"


    ''' <summary>
    ''' Each registration gives the property name, its value type and CombiLabelPanel as owner; the
    ''' name string must match the wrapper property so that XAML and bindings resolve to the same
    ''' stored value.
    ''' </summary>
    Public Shared ReadOnly HorizontalContentAlignmentProperty As DependencyProperty =
        DependencyProperty.Register("HorizontalContentAlignment",
            GetType(HorizontalAlignment),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))


    Public Shared ReadOnly FontWeightProperty As DependencyProperty =
        DependencyProperty.Register("FontWeight",
            GetType(FontWeight),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))

    Public Shared ReadOnly Content1Property As DependencyProperty =
        DependencyProperty.Register("Content1",
            GetType(String),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))

    Public Shared ReadOnly Content2Property As DependencyProperty =
        DependencyProperty.Register("Content2",
            GetType(String),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))


    Public Shared ReadOnly Foreground1Property As DependencyProperty =
        DependencyProperty.Register("Foreground1",
            GetType(Brush),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))

    Public Shared ReadOnly Foreground2Property As DependencyProperty =
        DependencyProperty.Register("Foreground2",
            GetType(Brush),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))

    ''' <summary>
    ''' Registered as Integer under the name Fontsize, so it is a property of its own, apart from
    ''' any FontSize property, and bindings must use this exact spelling.
    ''' </summary>
    Public Shared ReadOnly FontsizeProperty As DependencyProperty =
        DependencyProperty.Register("Fontsize",
            GetType(Integer),
            GetType(CombiLabelPanel),
            New PropertyMetadata(Nothing))

    Public Property HorizontalContentAlignment As HorizontalAlignment
        Get
            ' GetValue returns Object, so the value is converted to the declared property type on
            ' return.
            Return GetValue(HorizontalContentAlignmentProperty)
        End Get
        Set(value As HorizontalAlignment)
            Me.SetValue(HorizontalContentAlignmentProperty, value)
            ' WPF bindings, styles and XAML attributes set the dependency property directly, so
            ' this debug line runs only when the property is assigned through this wrapper in
            ' code.
            Debug.WriteLine(value)
        End Set
    End Property

    Public Property FontWeight As FontWeight
        Get
            Return GetValue(FontWeightProperty)
        End Get
        Set(value As FontWeight)
            Me.SetValue(FontWeightProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property

    ''' <summary>
    ''' Content1 and Content2 are plain strings rather than content objects, so each part of the
    ''' label can carry only text.
    ''' </summary>
    Public Property Content1 As String
        Get
            Return GetValue(Content1Property)
        End Get
        Set(value As String)
            Me.SetValue(Content1Property, value)
            Debug.WriteLine(value)
        End Set
    End Property

    Public Property Content2 As String
        Get
            Return GetValue(Content2Property)
        End Get
        Set(value As String)
            Me.SetValue(Content2Property, value)
            Debug.WriteLine(value)
        End Set
    End Property

    Public Property Foreground1 As Brush
        Get
            Return GetValue(Foreground1Property)
        End Get
        Set(value As Brush)
            Me.SetValue(Foreground1Property, value)
            Debug.WriteLine(value)
        End Set
    End Property

    Public Property Foreground2 As Brush
        Get
            Return GetValue(Foreground2Property)
        End Get
        Set(value As Brush)
            Me.SetValue(Foreground2Property, value)
            Debug.WriteLine(value)
        End Set
    End Property

    Public Property Fontsize As Integer
        Get
            Return GetValue(FontsizeProperty)
        End Get
        Set(value As Integer)
            Me.SetValue(FontsizeProperty, value)
            Debug.WriteLine(value)
        End Set
    End Property
#End Region
End Class
