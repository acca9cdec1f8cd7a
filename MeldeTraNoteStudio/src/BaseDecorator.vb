' Gives subclasses the innermost element that is not a decorator, found by recursing through
' nested BaseDecorator children.
Imports System.Windows
Imports System.Windows.Controls

Public MustInherit Class BaseDecorator : Inherits Decorator

    Protected ReadOnly Property DecoratedUIElement As UIElement
        Get
            If TypeOf Child Is BaseDecorator Then
                Return (TryCast(Child, BaseDecorator)).DecoratedUIElement
            Else
                Return Child
            End If
        End Get
    End Property

End Class
